' Copies the fields of task definition, task type, info field definition, functional access right,
' contact, context key, grid configuration, location type and bill-of-material implosion DTOs, all
' as overloads of one shared Copy. Each type has up to two forms: a one-argument form that builds
' a new instance from the source, and a source/target form that overwrites an existing target in
' place and returns it. The in-place forms first pass the optional counter through HandleCounter
' and ShouldBreak, then reject a null source or target, in that order, and return Nothing in
' either case. A nested value goes through another Copy overload only where a line calls Copy
' explicitly; every other property is assigned straight from the source.
Imports RnD.BusinessLayer.Interfaces.Model

Partial Public Class DeepCopy

    ''' <summary>
    ''' Overwrites each listed property of target with the value read from source and returns that
    ''' same target instance, so the result is either target itself or Nothing. The header
    ''' properties come first, followed by the members from TaskKeys to RqClassesLayouts, and none
    ''' of them passes through Copy.
    ''' </summary>
    Shared Function Copy(source As TaskDefinitionFullDTO,
                         target As TaskDefinitionFullDTO,
                         ParamArray counter() As Integer) As TaskDefinitionFullDTO
        ' A caller that omits the counter gets a zero-length array here, because an omitted
        ' ParamArray argument arrives as an empty array. A call of Copy(s, t, 3) arrives as a
        ' one-element array holding 3. The array is then replaced by whatever HandleCounter
        ' returns, and only that result is given to ShouldBreak.
        counter = HandleCounter(counter)
        ' The stop check runs before the null check. When ShouldBreak answers True, Nothing is
        ' returned even for valid arguments and target is left untouched, so a caller that gets
        ' Nothing cannot tell this case from a null argument.
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        ' Both guards return before any assignment, so a rejected call never leaves target partly
        ' written.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If


        ' Source and target are known to be non-null from here on, so each property is read and
        ' written without further checks.
        target.ShortDescription = source.ShortDescription
        target.TaskType = source.TaskType
        target.TaskTypeDescription = source.TaskTypeDescription
        target.ID = source.ID
        target.ObjectVersion = source.ObjectVersion
        target.Description = source.Description
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.SqlValue = source.SqlValue
        target.HasTaskOfTypeRqClass = source.HasTaskOfTypeRqClass
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        target.OverridenIsEnabled = source.OverridenIsEnabled
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycle = source.LifeCycle
        target.LifeCycleDescription = source.LifeCycleDescription
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.StatusStyle1 = source.StatusStyle1
        target.LogHistory = source.LogHistory
        target.UNIQUE_ID = source.UNIQUE_ID
        target.UserId = source.UserId
        target.IsPersonalTask = source.IsPersonalTask
        ' From TaskKeys onward, the members written are ones the header in-place overload does not
        ' set. They are assigned as the source returns them, not through Copy.
        target.TaskKeys = source.TaskKeys
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties
        target.Preferences = source.Preferences
        target.DefaultPreferenceValues = source.DefaultPreferenceValues
        target.Reports = source.Reports
        target.Expression = source.Expression
        target.RqClassesLayouts = source.RqClassesLayouts

        ' Returning target lets a caller chain the call, or test the result for Nothing to learn
        ' whether the copy actually ran.
        Return target
    End Function
    ''' <summary>
    ''' Builds a fresh header holding the same 23 header properties that the in-place overload sets.
    ''' This form takes no counter, so ShouldBreak never stops it, and only a null source yields
    ''' Nothing.
    ''' </summary>
    Shared Function Copy(source As TaskDefinitionHeaderDTO) As TaskDefinitionHeaderDTO
        If source Is Nothing Then
            Return Nothing
        End If
        ' The object initializer assigns the properties after the parameterless constructor has
        ' run, so any default the constructor gives these properties is replaced by the source
        ' value.
        Dim r As New TaskDefinitionHeaderDTO With
            {
                 .ShortDescription = source.ShortDescription,
                 .TaskType = source.TaskType,
                 .TaskTypeDescription = source.TaskTypeDescription,
                 .ID = source.ID,
                 .ObjectVersion = source.ObjectVersion,
                 .Description = source.Description,
                 .EffectiveFrom = source.EffectiveFrom,
                 .EffectiveTill = source.EffectiveTill,
                 .SqlValue = source.SqlValue,
                 .HasTaskOfTypeRqClass = source.HasTaskOfTypeRqClass,
                 .Active = source.Active,
                 .AllowModify = source.AllowModify,
                 .OverridenIsEnabled = source.OverridenIsEnabled,
                 .LifecycleVersion = source.LifecycleVersion,
                 .LifeCycle = source.LifeCycle,
                 .LifeCycleDescription = source.LifeCycleDescription,
                 .Status = source.Status,
                 .StatusDescription = source.StatusDescription,
                 .StatusStyle1 = source.StatusStyle1,
                 .LogHistory = source.LogHistory,
                 .UNIQUE_ID = source.UNIQUE_ID,
                 .UserId = source.UserId,
                 .IsPersonalTask = source.IsPersonalTask
            }

        Return r
    End Function
    ''' <summary>
    ''' Follows the same sequence as the full task definition overload: counter check, null check,
    ''' then a property-by-property overwrite of target. It writes only the 23 header properties.
    ''' </summary>
    Shared Function Copy(source As TaskDefinitionHeaderDTO,
                         target As TaskDefinitionHeaderDTO,
                         ParamArray counter() As Integer) As TaskDefinitionHeaderDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        ' As in every in-place overload here, a null on either side returns Nothing rather than
        ' target, and nothing has been written at that point.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If


        target.ShortDescription = source.ShortDescription
        target.TaskType = source.TaskType
        target.TaskTypeDescription = source.TaskTypeDescription
        target.ID = source.ID
        target.ObjectVersion = source.ObjectVersion
        target.Description = source.Description
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.SqlValue = source.SqlValue
        target.HasTaskOfTypeRqClass = source.HasTaskOfTypeRqClass
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        target.OverridenIsEnabled = source.OverridenIsEnabled
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycle = source.LifeCycle
        target.LifeCycleDescription = source.LifeCycleDescription
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.StatusStyle1 = source.StatusStyle1
        target.LogHistory = source.LogHistory
        target.UNIQUE_ID = source.UNIQUE_ID
        target.UserId = source.UserId
        target.IsPersonalTask = source.IsPersonalTask


        ' On success the caller gets back the very instance it passed as target.
        Return target
    End Function
    ''' <summary>
    ''' Copies the two task type properties into a new instance, and a null source gives Nothing.
    ''' </summary>
    Shared Function Copy(source As TaskTypeDTO) As TaskTypeDTO
        If source Is Nothing Then
            Return Nothing
        End If
        Dim r As New TaskTypeDTO With
            {
                 .TaskType = source.TaskType,
                 .Description = source.Description
            }

        Return r
    End Function
    ''' <summary>
    ''' This is the in-place counterpart for task types: once the counter and null checks pass,
    ''' TaskType and Description of target are overwritten and target is returned.
    ''' </summary>
    Shared Function Copy(source As TaskTypeDTO,
                         target As TaskTypeDTO,
                         ParamArray counter() As Integer) As TaskTypeDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If


        target.TaskType = source.TaskType
        target.Description = source.Description


        Return target
    End Function
    ''' <summary>
    ''' Creates a new info field header from 32 properties. SpinInformation is the one property
    ''' passed through Copy, which resolves by that property's declared type to the matching
    ''' one-argument overload. Every other property, ValueList and DocumentHeaders included, is
    ''' assigned straight from the source.
    ''' </summary>
    Shared Function Copy(source As InfoProfileInfoFieldDefinitionHeaderDTO) As InfoProfileInfoFieldDefinitionHeaderDTO
        If source Is Nothing Then
            Return Nothing
        End If
        Dim r As New InfoProfileInfoFieldDefinitionHeaderDTO With
            {
                 .IP = source.IP,
                 .Version = source.Version,
                 .IE = source.IE,
                 .IE_Version = source.IE_Version,
                 .Sequence = source.Sequence,
                 .Position = source.Position,
                 .PositionX = source.PositionX,
                 .PositionY = source.PositionY,
                 .IsMandatory = source.IsMandatory,
                 .IsHidden = source.IsHidden,
                 .IsProtected = source.IsProtected,
                 .DefaultValueType = source.DefaultValueType,
                 .DisplayTitle = source.DisplayTitle,
                 .DisplayTitle2 = source.DisplayTitle2,
                 .DisplayType = source.DisplayType,
                 .DisplayRows = source.DisplayRows,
                 .DisplayLength = source.DisplayLength,
                 .IE_Value = source.IE_Value,
                 .UseIE = source.UseIE,
                 .ValueList = source.ValueList,
                 .SqlValue = source.SqlValue,
                 .SpinInformation = Copy(source.SpinInformation),
                 .UseCurrentVersion = source.UseCurrentVersion,
                 .Format = source.Format,
                 .ShortDescription = source.ShortDescription,
                 .Identifier = source.Identifier,
                 .RadioButtonGroup = source.RadioButtonGroup,
                 .SpreadSheet = source.SpreadSheet,
                 .CommentRequired = source.CommentRequired,
                 .CalculationFormula = source.CalculationFormula,
                 .Align = source.Align,
                 .DocumentHeaders = source.DocumentHeaders
            }

        Return r
    End Function
    ''' <summary>
    ''' Overwrites target with the same 32 properties as the one-argument form, after the usual
    ''' counter and null checks.
    ''' </summary>
    Shared Function Copy(source As InfoProfileInfoFieldDefinitionHeaderDTO,
                         target As InfoProfileInfoFieldDefinitionHeaderDTO,
                         ParamArray counter() As Integer) As InfoProfileInfoFieldDefinitionHeaderDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If


        target.IP = source.IP
        target.Version = source.Version
        target.IE = source.IE
        target.IE_Version = source.IE_Version
        target.Sequence = source.Sequence
        target.Position = source.Position
        target.PositionX = source.PositionX
        target.PositionY = source.PositionY
        target.IsMandatory = source.IsMandatory
        target.IsHidden = source.IsHidden
        target.IsProtected = source.IsProtected
        target.DefaultValueType = source.DefaultValueType
        target.DisplayTitle = source.DisplayTitle
        target.DisplayTitle2 = source.DisplayTitle2
        target.DisplayType = source.DisplayType
        target.DisplayRows = source.DisplayRows
        target.DisplayLength = source.DisplayLength
        target.IE_Value = source.IE_Value
        target.UseIE = source.UseIE
        target.ValueList = source.ValueList
        target.SqlValue = source.SqlValue
        ' Unlike the one-argument form, this assigns SpinInformation as the source property
        ' returns it, without passing it through Copy.
        target.SpinInformation = source.SpinInformation
        target.UseCurrentVersion = source.UseCurrentVersion
        target.Format = source.Format
        target.ShortDescription = source.ShortDescription
        target.Identifier = source.Identifier
        target.RadioButtonGroup = source.RadioButtonGroup
        target.SpreadSheet = source.SpreadSheet
        target.CommentRequired = source.CommentRequired
        target.CalculationFormula = source.CalculationFormula
        target.Align = source.Align
        target.DocumentHeaders = source.DocumentHeaders


        Return target
    End Function
    ''' <summary>
    ''' Builds a new full info field from the 32 header properties plus CalculationFormulas,
    ''' Attributes, ParameterSpecSetGrid, LayoutDetails, BomHeaderLayoutDetails, Translations and
    ''' LocalizableProperties. SpinInformation and ParameterSpecSetGrid go through Copy, and the
    ''' rest are assigned directly.
    ''' </summary>
    Shared Function Copy(source As InfoProfileInfoFieldDefinitionFullDTO) As InfoProfileInfoFieldDefinitionFullDTO
        If source Is Nothing Then
            Return Nothing
        End If
        Dim r As New InfoProfileInfoFieldDefinitionFullDTO With
            {
                 .IP = source.IP,
                 .Version = source.Version,
                 .IE = source.IE,
                 .IE_Version = source.IE_Version,
                 .Sequence = source.Sequence,
                 .Position = source.Position,
                 .PositionX = source.PositionX,
                 .PositionY = source.PositionY,
                 .IsMandatory = source.IsMandatory,
                 .IsHidden = source.IsHidden,
                 .IsProtected = source.IsProtected,
                 .DefaultValueType = source.DefaultValueType,
                 .DisplayTitle = source.DisplayTitle,
                 .DisplayTitle2 = source.DisplayTitle2,
                 .DisplayType = source.DisplayType,
                 .DisplayRows = source.DisplayRows,
                 .DisplayLength = source.DisplayLength,
                 .IE_Value = source.IE_Value,
                 .UseIE = source.UseIE,
                 .ValueList = source.ValueList,
                 .SqlValue = source.SqlValue,
                 .SpinInformation = Copy(source.SpinInformation),
                 .UseCurrentVersion = source.UseCurrentVersion,
                 .Format = source.Format,
                 .ShortDescription = source.ShortDescription,
                 .Identifier = source.Identifier,
                 .RadioButtonGroup = source.RadioButtonGroup,
                 .SpreadSheet = source.SpreadSheet,
                 .CommentRequired = source.CommentRequired,
                 .CalculationFormula = source.CalculationFormula,
                 .Align = source.Align,
                 .DocumentHeaders = source.DocumentHeaders,
                 .CalculationFormulas = source.CalculationFormulas,
                 .Attributes = source.Attributes,
                 .ParameterSpecSetGrid = Copy(source.ParameterSpecSetGrid),
                 .LayoutDetails = source.LayoutDetails,
                 .BomHeaderLayoutDetails = source.BomHeaderLayoutDetails,
                 .Translations = source.Translations,
                 .LocalizableProperties = source.LocalizableProperties
            }

        Return r
    End Function
    ''' <summary>
    ''' This in-place full info field copy writes the same 39 properties, and returns target only
    ''' when the counter and null checks pass.
    ''' </summary>
    Shared Function Copy(source As InfoProfileInfoFieldDefinitionFullDTO,
                         target As InfoProfileInfoFieldDefinitionFullDTO,
                         ParamArray counter() As Integer) As InfoProfileInfoFieldDefinitionFullDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If


        target.IP = source.IP
        target.Version = source.Version
        target.IE = source.IE
        target.IE_Version = source.IE_Version
        target.Sequence = source.Sequence
        target.Position = source.Position
        target.PositionX = source.PositionX
        target.PositionY = source.PositionY
        target.IsMandatory = source.IsMandatory
        target.IsHidden = source.IsHidden
        target.IsProtected = source.IsProtected
        target.DefaultValueType = source.DefaultValueType
        target.DisplayTitle = source.DisplayTitle
        target.DisplayTitle2 = source.DisplayTitle2
        target.DisplayType = source.DisplayType
        target.DisplayRows = source.DisplayRows
        target.DisplayLength = source.DisplayLength
        target.IE_Value = source.IE_Value
        target.UseIE = source.UseIE
        target.ValueList = source.ValueList
        target.SqlValue = source.SqlValue
        ' SpinInformation here, and ParameterSpecSetGrid further down, are assigned straight from
        ' the source rather than going through Copy as they do in the one-argument form.
        target.SpinInformation = source.SpinInformation
        target.UseCurrentVersion = source.UseCurrentVersion
        target.Format = source.Format
        target.ShortDescription = source.ShortDescription
        target.Identifier = source.Identifier
        target.RadioButtonGroup = source.RadioButtonGroup
        target.SpreadSheet = source.SpreadSheet
        target.CommentRequired = source.CommentRequired
        target.CalculationFormula = source.CalculationFormula
        target.Align = source.Align
        target.DocumentHeaders = source.DocumentHeaders
        target.CalculationFormulas = source.CalculationFormulas
        target.Attributes = source.Attributes
        target.ParameterSpecSetGrid = source.ParameterSpecSetGrid
        target.LayoutDetails = source.LayoutDetails
        target.BomHeaderLayoutDetails = source.BomHeaderLayoutDetails
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties


        Return target
    End Function
    ''' <summary>
    ''' Copies the eight access right properties into a new instance, keeping FunctionalAccess and
    ''' OverridenFunctionalAccess as two separate values.
    ''' </summary>
    Shared Function Copy(source As FunctionalAccessRightDTO) As FunctionalAccessRightDTO
        If source Is Nothing Then
            Return Nothing
        End If
        Dim r As New FunctionalAccessRightDTO With
            {
                 .Application = source.Application,
                 .Description = source.Description,
                 .Feature = source.Feature,
                 .FeatureDescription = source.FeatureDescription,
                 .Topic = source.Topic,
                 .TopicDescription = source.TopicDescription,
                 .FunctionalAccess = source.FunctionalAccess,
                 .OverridenFunctionalAccess = source.OverridenFunctionalAccess
            }

        Return r
    End Function
    ''' <summary>
    ''' This is the in-place form for access rights: counter check, null check, then the same eight
    ''' properties written onto target.
    ''' </summary>
    Shared Function Copy(source As FunctionalAccessRightDTO,
                         target As FunctionalAccessRightDTO,
                         ParamArray counter() As Integer) As FunctionalAccessRightDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If


        target.Application = source.Application
        target.Description = source.Description
        target.Feature = source.Feature
        target.FeatureDescription = source.FeatureDescription
        target.Topic = source.Topic
        target.TopicDescription = source.TopicDescription
        target.FunctionalAccess = source.FunctionalAccess
        target.OverridenFunctionalAccess = source.OverridenFunctionalAccess


        Return target
    End Function
    ''' <summary>
    ''' Builds a new full contact. Image is the only property passed through Copy; Attributes and
    ''' all the others are assigned directly.
    ''' </summary>
    Shared Function Copy(source As ContactFullDTO) As ContactFullDTO
        If source Is Nothing Then
            Return Nothing
        End If
        ' The properties are set one by one rather than through an object initializer because the
        ' AccessRight write goes through a cast to ContactHeaderDTO, and an initializer cannot
        ' express that.
        Dim r As New ContactFullDTO

        r.AllowModify = source.AllowModify
        ' The cast to ContactHeaderDTO makes member lookup happen on that type, so this writes the
        ' AccessRight declared there and not any member of the same name that ContactFullDTO
        ' itself may declare.
        DirectCast(r, ContactHeaderDTO).AccessRight = source.AccessRight
        r.ID = source.ID
        r.ApplicationUser = source.ApplicationUser
        r.PrimaryEmail = source.PrimaryEmail
        r.Title = source.Title
        r.Company = source.Company
        r.FunctionName = source.FunctionName
        r.PhoneNumber = source.PhoneNumber
        r.LogHistory = source.LogHistory
        r.AccountName = source.AccountName
        r.CompanyDescription = source.CompanyDescription
        r.FirstName = source.FirstName
        r.MiddleName = source.MiddleName
        r.LastName = source.LastName
        r.FullName = source.FullName
        DirectCast(r, ContactHeaderDTO).AccessRight = source.AccessRight
        r.ObjectType = source.ObjectType
        r.LifeCycle = source.LifeCycle
        r.LifecycleVersion = source.LifecycleVersion
        r.Active = source.Active
        r.StatusStyle1 = source.StatusStyle1
        r.Status = source.Status
        r.StatusDescription = source.StatusDescription
        r.AllowModify = source.AllowModify
        ' Copy resolves by the declared type of Image to its one-argument overload, and the new
        ' contact receives whatever that overload returns for the source's Image.
        r.Image = Copy(source.Image)
        r.Attributes = source.Attributes

        Return r
    End Function
    ''' <summary>
    ''' Overwrites an existing full contact once the counter and null checks pass. Unlike the other
    ''' in-place overloads here, it passes one nested value, Image, through Copy.
    ''' </summary>
    Shared Function Copy(source As ContactFullDTO,
                         target As ContactFullDTO,
                         ParamArray counter() As Integer) As ContactFullDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If


        target.AllowModify = source.AllowModify
        ' As in the one-argument form, the cast binds this write to the AccessRight declared on
        ' ContactHeaderDTO.
        DirectCast(target, ContactHeaderDTO).AccessRight = source.AccessRight
        target.ID = source.ID
        target.ApplicationUser = source.ApplicationUser
        target.PrimaryEmail = source.PrimaryEmail
        target.Title = source.Title
        target.Company = source.Company
        target.FunctionName = source.FunctionName
        target.PhoneNumber = source.PhoneNumber
        target.LogHistory = source.LogHistory
        target.AccountName = source.AccountName
        target.CompanyDescription = source.CompanyDescription
        target.FirstName = source.FirstName
        target.MiddleName = source.MiddleName
        target.LastName = source.LastName
        target.FullName = source.FullName
        DirectCast(target, ContactHeaderDTO).AccessRight = source.AccessRight
        target.ObjectType = source.ObjectType
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.Active = source.Active
        target.StatusStyle1 = source.StatusStyle1
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.AllowModify = source.AllowModify
        ' As in the source-only overload, Image is passed through Copy.
        target.Image = Copy(source.Image)
        target.Attributes = source.Attributes


        Return target
    End Function
    ''' <summary>
    ''' Builds a header contact with the same contact properties as the full form, minus Image and
    ''' Attributes. No cast is needed here because AccessRight is set directly on a
    ''' ContactHeaderDTO.
    ''' </summary>
    Shared Function Copy(source As ContactHeaderDTO) As ContactHeaderDTO
        If source Is Nothing Then
            Return Nothing
        End If
        Dim r As New ContactHeaderDTO

        r.AllowModify = source.AllowModify
        r.AccessRight = source.AccessRight
        r.ID = source.ID
        r.ApplicationUser = source.ApplicationUser
        r.PrimaryEmail = source.PrimaryEmail
        r.Title = source.Title
        r.Company = source.Company
        r.FunctionName = source.FunctionName
        r.PhoneNumber = source.PhoneNumber
        r.LogHistory = source.LogHistory
        r.AccountName = source.AccountName
        r.CompanyDescription = source.CompanyDescription
        r.FirstName = source.FirstName
        r.MiddleName = source.MiddleName
        r.LastName = source.LastName
        r.FullName = source.FullName
        r.AccessRight = source.AccessRight
        r.ObjectType = source.ObjectType
        r.LifeCycle = source.LifeCycle
        r.LifecycleVersion = source.LifecycleVersion
        r.Active = source.Active
        r.StatusStyle1 = source.StatusStyle1
        r.Status = source.Status
        r.StatusDescription = source.StatusDescription
        r.AllowModify = source.AllowModify

        Return r
    End Function
    ''' <summary>
    ''' This in-place header contact copy follows the usual order: counter check, null check,
    ''' property writes, then target returned.
    ''' </summary>
    Shared Function Copy(source As ContactHeaderDTO,
                         target As ContactHeaderDTO,
                         ParamArray counter() As Integer) As ContactHeaderDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If


        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.ApplicationUser = source.ApplicationUser
        target.PrimaryEmail = source.PrimaryEmail
        target.Title = source.Title
        target.Company = source.Company
        target.FunctionName = source.FunctionName
        target.PhoneNumber = source.PhoneNumber
        target.LogHistory = source.LogHistory
        target.AccountName = source.AccountName
        target.CompanyDescription = source.CompanyDescription
        target.FirstName = source.FirstName
        target.MiddleName = source.MiddleName
        target.LastName = source.LastName
        target.FullName = source.FullName
        target.AccessRight = source.AccessRight
        target.ObjectType = source.ObjectType
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.Active = source.Active
        target.StatusStyle1 = source.StatusStyle1
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.AllowModify = source.AllowModify


        Return target
    End Function
    ''' <summary>
    ''' Copies the ten context key properties into a new instance. ValueList and AttributeValues are
    ''' assigned directly and do not pass through Copy.
    ''' </summary>
    Shared Function Copy(source As ContextKeyDTO) As ContextKeyDTO
        If source Is Nothing Then
            Return Nothing
        End If
        ' Key is written in brackets so the compiler reads it as the property name and not as the
        ' Key modifier used in anonymous type declarations.
        Dim r As New ContextKeyDTO With
            {
                 .Context = source.Context,
                 .ContextDescription = source.ContextDescription,
                 .Sequence = source.Sequence,
                 .KeyType = source.KeyType,
                 .Description = source.Description,
                 .[Key] = source.[Key],
                 .Value = source.Value,
                 .ValueList = source.ValueList,
                 .AttributeValues = source.AttributeValues,
                 .Mandatory = source.Mandatory
            }

        Return r
    End Function
    ''' <summary>
    ''' This in-place context key copy writes the same ten properties, and the bracketed Key below
    ''' is the same property as in the one-argument form.
    ''' </summary>
    Shared Function Copy(source As ContextKeyDTO,
                         target As ContextKeyDTO,
                         ParamArray counter() As Integer) As ContextKeyDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If


        target.Context = source.Context
        target.ContextDescription = source.ContextDescription
        target.Sequence = source.Sequence
        target.KeyType = source.KeyType
        target.Description = source.Description
        target.[Key] = source.[Key]
        target.Value = source.Value
        target.ValueList = source.ValueList
        target.AttributeValues = source.AttributeValues
        target.Mandatory = source.Mandatory


        Return target
    End Function
    ''' <summary>
    ''' Creates a new grid configuration. Its ParameterProfileGridInfoField is run through the Copy
    ''' overload for that property's declared type, while ValueColumn is assigned directly.
    ''' </summary>
    Shared Function Copy(source As NutritionalGridConfigurationDTO) As NutritionalGridConfigurationDTO
        If source Is Nothing Then
            Return Nothing
        End If
        Dim r As New NutritionalGridConfigurationDTO With
            {
                 .ParameterProfileGridInfoField = Copy(source.ParameterProfileGridInfoField),
                 .ValueColumn = source.ValueColumn
            }

        Return r
    End Function
    ''' <summary>
    ''' This is the in-place grid configuration copy, guarded like the others by the counter check
    ''' and then the null check.
    ''' </summary>
    Shared Function Copy(source As NutritionalGridConfigurationDTO,
                         target As NutritionalGridConfigurationDTO,
                         ParamArray counter() As Integer) As NutritionalGridConfigurationDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If


        ' Here ParameterProfileGridInfoField is assigned as the source returns it, without going
        ' through Copy.
        target.ParameterProfileGridInfoField = source.ParameterProfileGridInfoField
        target.ValueColumn = source.ValueColumn


        Return target
    End Function
    ''' <summary>
    ''' Copies the twenty location type properties into a new instance, including GUID, UNIQUE_ID
    ''' and Locations, with Locations assigned directly.
    ''' </summary>
    Shared Function Copy(source As LocationTypeDTO) As LocationTypeDTO
        If source Is Nothing Then
            Return Nothing
        End If
        Dim r As New LocationTypeDTO With
            {
                 .ID = source.ID,
                 .Description = source.Description,
                 .EffectiveFrom = source.EffectiveFrom,
                 .EffectiveTill = source.EffectiveTill,
                 .LogHistory = source.LogHistory,
                 .UNIQUE_ID = source.UNIQUE_ID,
                 .GUID = source.GUID,
                 .ObjectType = source.ObjectType,
                 .Sequence = source.Sequence,
                 .Value = source.Value,
                 .LocationDescription = source.LocationDescription,
                 .Locations = source.Locations,
                 .LifecycleVersion = source.LifecycleVersion,
                 .LifeCycleDescription = source.LifeCycleDescription,
                 .StatusStyle1 = source.StatusStyle1,
                 .LifeCycle = source.LifeCycle,
                 .Status = source.Status,
                 .Active = source.Active,
                 .AllowModify = source.AllowModify,
                 .StatusDescription = source.StatusDescription
            }

        Return r
    End Function
    ''' <summary>
    ''' This in-place location type copy writes the same twenty properties once the counter and null
    ''' checks pass.
    ''' </summary>
    Shared Function Copy(source As LocationTypeDTO,
                         target As LocationTypeDTO,
                         ParamArray counter() As Integer) As LocationTypeDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If

        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If


        target.ID = source.ID
        target.Description = source.Description
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.LogHistory = source.LogHistory
        target.UNIQUE_ID = source.UNIQUE_ID
        target.GUID = source.GUID
        target.ObjectType = source.ObjectType
        target.Sequence = source.Sequence
        target.Value = source.Value
        target.LocationDescription = source.LocationDescription
        target.Locations = source.Locations
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.StatusStyle1 = source.StatusStyle1
        target.LifeCycle = source.LifeCycle
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        target.StatusDescription = source.StatusDescription


        Return target
    End Function
    ''' <summary>
    ''' Implosion results get a one-argument copy: RootSpecValue, ImplosionId and Results are
    ''' assigned directly into a new instance, and a null source gives Nothing.
    ''' </summary>
    Shared Function Copy(source As BillOfMaterialImplosionDTO) As BillOfMaterialImplosionDTO
        If source Is Nothing Then
            Return Nothing
        End If
        Dim r As New BillOfMaterialImplosionDTO With
            {
                 .RootSpecValue = source.RootSpecValue,
                 .ImplosionId = source.ImplosionId,
                 .Results = source.Results
            }

        Return r
    End Function
End Class
