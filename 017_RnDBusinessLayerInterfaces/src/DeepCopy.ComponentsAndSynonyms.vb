' Copies the frame, component, synonym and specification DTOs of the Belmebex model through Shared
' Copy overloads, one set per DTO type. Each type has a one-argument overload that builds and
' returns a new instance filled from source. The frame, component and synonym types also have an
' overload that writes into a target supplied by the caller and returns that same target. Those
' into-target overloads first run their ParamArray counter through HandleCounter and ShouldBreak,
' and they return Nothing without touching target when ShouldBreak is true or either argument is
' Nothing. Image and Material are the only values sent through a further Copy call. Every other
' property, collections included, is assigned directly from source.
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model

Partial Public Class DeepCopy

    ''' <summary>
    ''' Builds a new FrameFullDTO from source, covering the header values plus the five collection
    ''' properties, Attributes, InfoProfiles, AccessRights, Translations and LocalizableProperties.
    ''' A Nothing source gives Nothing rather than an empty DTO, so callers can pass optional frames
    ''' straight through.
    ''' </summary>
    Public Shared Function Copy(source As FrameFullDTO) As FrameFullDTO
        ' Returns before anything is allocated, so a Nothing input never yields a half-filled
        ' object.
        If source Is Nothing Then Return Nothing
        ' The result is always a fresh instance, so later assignments to target's own properties
        ' do not replace properties on source.
        Dim target As New FrameFullDTO
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.FrameValue = source.FrameValue
        target.Version = source.Version
        target.Description = source.Description
        target.CreatedBy = source.CreatedBy
        target.CreatedByUsername = source.CreatedByUsername
        target.CreatedOn = source.CreatedOn
        target.SpecificationType = source.SpecificationType
        target.SpecificationTypeDescription = source.SpecificationTypeDescription
        target.InheritAttribute = source.InheritAttribute
        target.StatusStyle1 = source.StatusStyle1
        target.LifeCycleDescription = source.LifeCycleDescription
        target.SpecificationLifeCycleDescription = source.SpecificationLifeCycleDescription
        target.SpecificationLifeCycleId = source.SpecificationLifeCycleId
        target.SpecificationLifeCycleVersion = source.SpecificationLifeCycleVersion
        target.FrameContext = source.FrameContext
        target.FrameContextDescription = source.FrameContextDescription
        target.LogHistory = source.LogHistory
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.Context = source.Context
        target.ImageLink = source.ImageLink
        ' Image is the one value here passed through another Copy overload rather than assigned.
        ' Whatever that overload returns for a Nothing Image ends up in target.Image.
        target.Image = Copy(source.Image)
        target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        target.ModifyReason = source.ModifyReason
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ObjectType = source.ObjectType
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycle = source.LifeCycle
        target.StatusDescription = source.StatusDescription
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        ' The collection properties from here down are assigned directly and not passed through
        ' Copy. Unless their setters copy, source and target end up holding the same collection
        ' objects, so adding to one collection shows up in the other.
        target.Attributes = source.Attributes
        target.InfoProfiles = source.InfoProfiles
        target.AccessRights = source.AccessRights
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties
        Return target
    End Function

    ''' <summary>
    ''' Overwrites the properties of an existing target with those of source and returns target
    ''' itself, not a new object. The ParamArray lets callers omit the counter entirely. In that
    ''' case Copy(src, tgt) passes an empty Integer array into HandleCounter.
    ''' </summary>
    Public Shared Function Copy(source As FrameFullDTO, target As FrameFullDTO, ParamArray counter() As Integer) As FrameFullDTO
        ' The counter is rebound to whatever HandleCounter returns before anything else runs. Only
        ' that result is given to ShouldBreak.
        counter = HandleCounter(counter)
        ' The break check comes before the null checks and before any assignment. When it stops
        ' the copy, target keeps every value it had and the caller receives Nothing.
        If ShouldBreak(counter) Then Return Nothing
        ' A Nothing source or a Nothing target both give Nothing. The caller therefore cannot tell
        ' a null argument apart from a ShouldBreak stop by the return value alone.
        If source Is Nothing Then Return Nothing
        If target Is Nothing Then Return Nothing
        ' From here the assignments mirror the one-argument FrameFullDTO overload field for field.
        ' A property added to FrameFullDTO has to be added to both methods, or the two copies will
        ' drift apart.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.FrameValue = source.FrameValue
        target.Version = source.Version
        target.Description = source.Description
        target.CreatedBy = source.CreatedBy
        target.CreatedByUsername = source.CreatedByUsername
        target.CreatedOn = source.CreatedOn
        target.SpecificationType = source.SpecificationType
        target.SpecificationTypeDescription = source.SpecificationTypeDescription
        target.InheritAttribute = source.InheritAttribute
        target.StatusStyle1 = source.StatusStyle1
        target.LifeCycleDescription = source.LifeCycleDescription
        target.SpecificationLifeCycleDescription = source.SpecificationLifeCycleDescription
        target.SpecificationLifeCycleId = source.SpecificationLifeCycleId
        target.SpecificationLifeCycleVersion = source.SpecificationLifeCycleVersion
        target.FrameContext = source.FrameContext
        target.FrameContextDescription = source.FrameContextDescription
        target.LogHistory = source.LogHistory
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.Context = source.Context
        target.ImageLink = source.ImageLink
        ' As in the one-argument overload, Image goes through Copy, so target gets its own Image
        ' rather than the instance source holds.
        target.Image = Copy(source.Image)
        target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        target.ModifyReason = source.ModifyReason
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ObjectType = source.ObjectType
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycle = source.LifeCycle
        target.StatusDescription = source.StatusDescription
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        ' Collections are assigned directly here too, so target gives up its previous collection
        ' references and takes source's.
        target.Attributes = source.Attributes
        target.InfoProfiles = source.InfoProfiles
        target.AccessRights = source.AccessRights
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties
        ' Returns the instance passed in, which lets callers chain the call or ignore the result.
        Return target
    End Function

    ''' <summary>
    ''' Builds a new FrameHeaderDTO with the same scalar values and Image handling as the
    ''' FrameFullDTO copy. It sets none of the five collection properties that the full overload
    ''' carries, so those stay at whatever the FrameHeaderDTO constructor leaves.
    ''' </summary>
    Public Shared Function Copy(source As FrameHeaderDTO) As FrameHeaderDTO
        ' Nothing in gives Nothing out, before any allocation.
        If source Is Nothing Then Return Nothing
        Dim target As New FrameHeaderDTO
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.FrameValue = source.FrameValue
        target.Version = source.Version
        target.Description = source.Description
        target.CreatedBy = source.CreatedBy
        target.CreatedByUsername = source.CreatedByUsername
        target.CreatedOn = source.CreatedOn
        target.SpecificationType = source.SpecificationType
        target.SpecificationTypeDescription = source.SpecificationTypeDescription
        target.InheritAttribute = source.InheritAttribute
        target.StatusStyle1 = source.StatusStyle1
        target.LifeCycleDescription = source.LifeCycleDescription
        target.SpecificationLifeCycleDescription = source.SpecificationLifeCycleDescription
        target.SpecificationLifeCycleId = source.SpecificationLifeCycleId
        target.SpecificationLifeCycleVersion = source.SpecificationLifeCycleVersion
        target.FrameContext = source.FrameContext
        target.FrameContextDescription = source.FrameContextDescription
        target.LogHistory = source.LogHistory
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.Context = source.Context
        target.ImageLink = source.ImageLink
        ' Image again goes through Copy, while ImageLink on the line above is assigned directly.
        target.Image = Copy(source.Image)
        target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        target.ModifyReason = source.ModifyReason
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ObjectType = source.ObjectType
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycle = source.LifeCycle
        target.StatusDescription = source.StatusDescription
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        ' A header copy never fills the frame collections, so code that needs Attributes or
        ' InfoProfiles must copy a FrameFullDTO instead.
        Return target
    End Function

    ''' <summary>
    ''' Into-target version of the FrameHeaderDTO copy. It follows the same gate sequence,
    ''' HandleCounter, ShouldBreak and then the null checks, and it leaves target's other members
    ''' untouched because only header properties are written.
    ''' </summary>
    Public Shared Function Copy(source As FrameHeaderDTO, target As FrameHeaderDTO, ParamArray counter() As Integer) As FrameHeaderDTO
        counter = HandleCounter(counter)
        ' Stopping here leaves target exactly as the caller passed it.
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing Then Return Nothing
        If target Is Nothing Then Return Nothing
        ' The counter stays inside this method. The Image copy below uses a one-argument Copy
        ' call, so the counter does not apply to it.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.FrameValue = source.FrameValue
        target.Version = source.Version
        target.Description = source.Description
        target.CreatedBy = source.CreatedBy
        target.CreatedByUsername = source.CreatedByUsername
        target.CreatedOn = source.CreatedOn
        target.SpecificationType = source.SpecificationType
        target.SpecificationTypeDescription = source.SpecificationTypeDescription
        target.InheritAttribute = source.InheritAttribute
        target.StatusStyle1 = source.StatusStyle1
        target.LifeCycleDescription = source.LifeCycleDescription
        target.SpecificationLifeCycleDescription = source.SpecificationLifeCycleDescription
        target.SpecificationLifeCycleId = source.SpecificationLifeCycleId
        target.SpecificationLifeCycleVersion = source.SpecificationLifeCycleVersion
        target.FrameContext = source.FrameContext
        target.FrameContextDescription = source.FrameContextDescription
        target.LogHistory = source.LogHistory
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.Context = source.Context
        target.ImageLink = source.ImageLink
        ' Image goes through Copy here, as in the into-target FrameFullDTO overload.
        target.Image = Copy(source.Image)
        target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        target.ModifyReason = source.ModifyReason
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ObjectType = source.ObjectType
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycle = source.LifeCycle
        target.StatusDescription = source.StatusDescription
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        ' Returns the same target reference the caller supplied.
        Return target
    End Function

    ''' <summary>
    ''' Builds a new ComponentFullDTO in a single object initializer. The With block runs its
    ''' assignments after the parameterless constructor, so any defaults the constructor sets are
    ''' overwritten by source's values.
    ''' </summary>
    Public Shared Function Copy(source As ComponentFullDTO) As ComponentFullDTO
        ' A Nothing source short-circuits before the initializer, which would otherwise read
        ' properties from Nothing.
        If source Is Nothing Then Return Nothing
        ' No member here passes through Copy. Scalars, quantities and the collections
        ' Translations, LocalizableProperties, Attributes, Allergens, DirectAllergens, Synonyms,
        ' Groups and Functions are all taken straight from source.
        Dim target As New ComponentFullDTO With {
            .ID = source.ID,
            .ObjectVersion = source.ObjectVersion,
            .ShortDescription = source.ShortDescription,
            .Quantity = source.Quantity,
            .StringQuantity = source.StringQuantity,
            .AbsoluteQuantity = source.AbsoluteQuantity,
            .ShowPercent = source.ShowPercent,
            .RelativeChildQuantities = source.RelativeChildQuantities,
            .Format = source.Format,
            .Description = source.Description,
            .Identifier = source.Identifier,
            .ParentIdentifier = source.ParentIdentifier,
            .Sequence = source.Sequence,
            .LifecycleVersion = source.LifecycleVersion,
            .LifeCycleDescription = source.LifeCycleDescription,
            .UNIQUE_ID = source.UNIQUE_ID,
            .Declared = source.Declared,
            .SourceComponentID = source.SourceComponentID,
            .SourceComponentVersion = source.SourceComponentVersion,
            .SourceComponentShortDescription = source.SourceComponentShortDescription,
            .ReconstitutionComponentID = source.ReconstitutionComponentID,
            .ReconstitutionComponentVersion = source.ReconstitutionComponentVersion,
            .ReconstitutionComponentShortDescription = source.ReconstitutionComponentShortDescription,
            .ReconstitutionFactor = source.ReconstitutionFactor,
            .SynonymID = source.SynonymID,
            .SynonymDescription = source.SynonymDescription,
            .GroupID = source.GroupID,
            .GroupName = source.GroupName,
            .FunctionID = source.FunctionID,
            .FunctionName = source.FunctionName,
            .ShowGroupPercent = source.ShowGroupPercent,
            .QuantitiesRelativeToGroup = source.QuantitiesRelativeToGroup,
            .ShowFunctionPercent = source.ShowFunctionPercent,
            .QuantitiesRelativeToFunction = source.QuantitiesRelativeToFunction,
            .Translations = source.Translations,
            .LocalizableProperties = source.LocalizableProperties,
            .LifeCycle = source.LifeCycle,
            .Status = source.Status,
            .Active = source.Active,
            .AllowModify = source.AllowModify,
            .StatusDescription = source.StatusDescription,
            .StatusStyle1 = source.StatusStyle1,
            .EffectiveFrom = source.EffectiveFrom,
            .EffectiveTill = source.EffectiveTill,
            .LogHistory = source.LogHistory,
            .Attributes = source.Attributes,
            .Allergens = source.Allergens,
            .DirectAllergens = source.DirectAllergens,
            .Synonyms = source.Synonyms,
            .Groups = source.Groups,
            .Functions = source.Functions
        }
        ' target is fully populated by the initializer, so it can be returned as soon as
        ' construction finishes.
        Return target
    End Function

    ''' <summary>
    ''' Into-target form of the ComponentFullDTO copy. It writes the same properties, in the same
    ''' order, as the initializer in the one-argument overload, and it returns target or Nothing.
    ''' </summary>
    Public Shared Function Copy(source As ComponentFullDTO, target As ComponentFullDTO, ParamArray counter() As Integer) As ComponentFullDTO
        ' HandleCounter receives an empty array when the caller omits the counter argument.
        counter = HandleCounter(counter)
        ' A break means no component property is written, so a partly built target never comes out
        ' of this method.
        If ShouldBreak(counter) Then Return Nothing
        ' The null checks run after the counter handling, so HandleCounter and ShouldBreak see the
        ' call even when source or target is Nothing.
        If source Is Nothing Then Return Nothing
        If target Is Nothing Then Return Nothing
        target.ID = source.ID
        target.ObjectVersion = source.ObjectVersion
        target.ShortDescription = source.ShortDescription
        target.Quantity = source.Quantity
        target.StringQuantity = source.StringQuantity
        target.AbsoluteQuantity = source.AbsoluteQuantity
        target.ShowPercent = source.ShowPercent
        target.RelativeChildQuantities = source.RelativeChildQuantities
        target.Format = source.Format
        target.Description = source.Description
        target.Identifier = source.Identifier
        target.ParentIdentifier = source.ParentIdentifier
        target.Sequence = source.Sequence
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.UNIQUE_ID = source.UNIQUE_ID
        target.Declared = source.Declared
        target.SourceComponentID = source.SourceComponentID
        target.SourceComponentVersion = source.SourceComponentVersion
        target.SourceComponentShortDescription = source.SourceComponentShortDescription
        target.ReconstitutionComponentID = source.ReconstitutionComponentID
        target.ReconstitutionComponentVersion = source.ReconstitutionComponentVersion
        target.ReconstitutionComponentShortDescription = source.ReconstitutionComponentShortDescription
        target.ReconstitutionFactor = source.ReconstitutionFactor
        target.SynonymID = source.SynonymID
        target.SynonymDescription = source.SynonymDescription
        target.GroupID = source.GroupID
        target.GroupName = source.GroupName
        target.FunctionID = source.FunctionID
        target.FunctionName = source.FunctionName
        target.ShowGroupPercent = source.ShowGroupPercent
        target.QuantitiesRelativeToGroup = source.QuantitiesRelativeToGroup
        target.ShowFunctionPercent = source.ShowFunctionPercent
        target.QuantitiesRelativeToFunction = source.QuantitiesRelativeToFunction
        ' Translations and LocalizableProperties are assigned directly here, as in the
        ' one-argument overload.
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties
        target.LifeCycle = source.LifeCycle
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        target.StatusDescription = source.StatusDescription
        target.StatusStyle1 = source.StatusStyle1
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.LogHistory = source.LogHistory
        ' The last six collections are the ones the ComponentHeaderDTO copies leave out. Direct
        ' assignment means target takes source's instances of them.
        target.Attributes = source.Attributes
        target.Allergens = source.Allergens
        target.DirectAllergens = source.DirectAllergens
        target.Synonyms = source.Synonyms
        target.Groups = source.Groups
        target.Functions = source.Functions
        ' Returns the caller's own target object after it has been updated.
        Return target
    End Function

    ''' <summary>
    ''' Builds a new ComponentHeaderDTO from the same scalar list as the component full copy, plus
    ''' Translations and LocalizableProperties. It carries none of Attributes, Allergens,
    ''' DirectAllergens, Synonyms, Groups or Functions.
    ''' </summary>
    Public Shared Function Copy(source As ComponentHeaderDTO) As ComponentHeaderDTO
        ' Nothing in gives Nothing out.
        If source Is Nothing Then Return Nothing
        ' All values are set in one initializer, and none of them goes through Copy.
        Dim target As New ComponentHeaderDTO With {
            .ID = source.ID,
            .ObjectVersion = source.ObjectVersion,
            .ShortDescription = source.ShortDescription,
            .Quantity = source.Quantity,
            .StringQuantity = source.StringQuantity,
            .AbsoluteQuantity = source.AbsoluteQuantity,
            .ShowPercent = source.ShowPercent,
            .RelativeChildQuantities = source.RelativeChildQuantities,
            .Format = source.Format,
            .Description = source.Description,
            .Identifier = source.Identifier,
            .ParentIdentifier = source.ParentIdentifier,
            .Sequence = source.Sequence,
            .LifecycleVersion = source.LifecycleVersion,
            .LifeCycleDescription = source.LifeCycleDescription,
            .UNIQUE_ID = source.UNIQUE_ID,
            .Declared = source.Declared,
            .SourceComponentID = source.SourceComponentID,
            .SourceComponentVersion = source.SourceComponentVersion,
            .SourceComponentShortDescription = source.SourceComponentShortDescription,
            .ReconstitutionComponentID = source.ReconstitutionComponentID,
            .ReconstitutionComponentVersion = source.ReconstitutionComponentVersion,
            .ReconstitutionComponentShortDescription = source.ReconstitutionComponentShortDescription,
            .ReconstitutionFactor = source.ReconstitutionFactor,
            .SynonymID = source.SynonymID,
            .SynonymDescription = source.SynonymDescription,
            .GroupID = source.GroupID,
            .GroupName = source.GroupName,
            .FunctionID = source.FunctionID,
            .FunctionName = source.FunctionName,
            .ShowGroupPercent = source.ShowGroupPercent,
            .QuantitiesRelativeToGroup = source.QuantitiesRelativeToGroup,
            .ShowFunctionPercent = source.ShowFunctionPercent,
            .QuantitiesRelativeToFunction = source.QuantitiesRelativeToFunction,
            .Translations = source.Translations,
            .LocalizableProperties = source.LocalizableProperties,
            .LifeCycle = source.LifeCycle,
            .Status = source.Status,
            .Active = source.Active,
            .AllowModify = source.AllowModify,
            .StatusDescription = source.StatusDescription,
            .StatusStyle1 = source.StatusStyle1,
            .EffectiveFrom = source.EffectiveFrom,
            .EffectiveTill = source.EffectiveTill,
            .LogHistory = source.LogHistory
        }
        ' The result holds no allergen, synonym, group or function data from source.
        Return target
    End Function

    ''' <summary>
    ''' Into-target ComponentHeaderDTO copy. Because it writes only header members, any collections
    ''' already on target survive the call unchanged.
    ''' </summary>
    Public Shared Function Copy(source As ComponentHeaderDTO, target As ComponentHeaderDTO, ParamArray counter() As Integer) As ComponentHeaderDTO
        counter = HandleCounter(counter)
        ' The copy stops before any write when ShouldBreak is true, and Nothing goes back to the
        ' caller.
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing Then Return Nothing
        If target Is Nothing Then Return Nothing
        ' The assignment order matches the initializer of the one-argument header overload, so the
        ' two methods can be compared line by line when a property is added.
        target.ID = source.ID
        target.ObjectVersion = source.ObjectVersion
        target.ShortDescription = source.ShortDescription
        target.Quantity = source.Quantity
        target.StringQuantity = source.StringQuantity
        target.AbsoluteQuantity = source.AbsoluteQuantity
        target.ShowPercent = source.ShowPercent
        target.RelativeChildQuantities = source.RelativeChildQuantities
        target.Format = source.Format
        target.Description = source.Description
        target.Identifier = source.Identifier
        target.ParentIdentifier = source.ParentIdentifier
        target.Sequence = source.Sequence
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.UNIQUE_ID = source.UNIQUE_ID
        target.Declared = source.Declared
        target.SourceComponentID = source.SourceComponentID
        target.SourceComponentVersion = source.SourceComponentVersion
        target.SourceComponentShortDescription = source.SourceComponentShortDescription
        target.ReconstitutionComponentID = source.ReconstitutionComponentID
        target.ReconstitutionComponentVersion = source.ReconstitutionComponentVersion
        target.ReconstitutionComponentShortDescription = source.ReconstitutionComponentShortDescription
        target.ReconstitutionFactor = source.ReconstitutionFactor
        target.SynonymID = source.SynonymID
        target.SynonymDescription = source.SynonymDescription
        target.GroupID = source.GroupID
        target.GroupName = source.GroupName
        target.FunctionID = source.FunctionID
        target.FunctionName = source.FunctionName
        target.ShowGroupPercent = source.ShowGroupPercent
        target.QuantitiesRelativeToGroup = source.QuantitiesRelativeToGroup
        target.ShowFunctionPercent = source.ShowFunctionPercent
        target.QuantitiesRelativeToFunction = source.QuantitiesRelativeToFunction
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties
        target.LifeCycle = source.LifeCycle
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        target.StatusDescription = source.StatusDescription
        target.StatusStyle1 = source.StatusStyle1
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.LogHistory = source.LogHistory
        ' Returns target itself, or Nothing from one of the early exits above.
        Return target
    End Function

    ''' <summary>
    ''' Builds a new SynonymFullDTO. Its one collection beyond Translations and
    ''' LocalizableProperties is Regulations, which the header copy leaves out.
    ''' </summary>
    Public Shared Function Copy(source As SynonymFullDTO) As SynonymFullDTO
        ' A Nothing source returns Nothing without constructing anything.
        If source Is Nothing Then Return Nothing
        ' Every member, Regulations included, is assigned directly from source.
        Dim target As New SynonymFullDTO With {
            .ID = source.ID,
            .ShortDescription = source.ShortDescription,
            .Description = source.Description,
            .LifecycleVersion = source.LifecycleVersion,
            .LifeCycleDescription = source.LifeCycleDescription,
            .UNIQUE_ID = source.UNIQUE_ID,
            .ObjectType = source.ObjectType,
            .Translations = source.Translations,
            .LocalizableProperties = source.LocalizableProperties,
            .LifeCycle = source.LifeCycle,
            .Status = source.Status,
            .Active = source.Active,
            .AllowModify = source.AllowModify,
            .StatusDescription = source.StatusDescription,
            .StatusStyle1 = source.StatusStyle1,
            .EffectiveFrom = source.EffectiveFrom,
            .EffectiveTill = source.EffectiveTill,
            .LogHistory = source.LogHistory,
            .Regulations = source.Regulations
        }
        ' Hands back the newly built instance.
        Return target
    End Function

    ''' <summary>
    ''' Writes synonym properties into an existing target after the counter gate, then returns that
    ''' target.
    ''' </summary>
    Public Shared Function Copy(source As SynonymFullDTO, target As SynonymFullDTO, ParamArray counter() As Integer) As SynonymFullDTO
        counter = HandleCounter(counter)
        ' When ShouldBreak is true, target keeps all of its previous values.
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing Then Return Nothing
        ' A Nothing target returns Nothing rather than creating a new instance, so this overload
        ' never allocates.
        If target Is Nothing Then Return Nothing
        target.ID = source.ID
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ObjectType = source.ObjectType
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties
        target.LifeCycle = source.LifeCycle
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        target.StatusDescription = source.StatusDescription
        target.StatusStyle1 = source.StatusStyle1
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.LogHistory = source.LogHistory
        ' Regulations is written last and directly, so after the call target holds source's
        ' Regulations reference.
        target.Regulations = source.Regulations
        ' Returns the updated target.
        Return target
    End Function

    ''' <summary>
    ''' Builds a new SynonymHeaderDTO from the same members as the full synonym copy, leaving out
    ''' Regulations.
    ''' </summary>
    Public Shared Function Copy(source As SynonymHeaderDTO) As SynonymHeaderDTO
        ' Nothing in gives Nothing out.
        If source Is Nothing Then Return Nothing
        ' Unlike the frame header copy, this header copy does carry Translations and
        ' LocalizableProperties.
        Dim target As New SynonymHeaderDTO With {
            .ID = source.ID,
            .ShortDescription = source.ShortDescription,
            .Description = source.Description,
            .LifecycleVersion = source.LifecycleVersion,
            .LifeCycleDescription = source.LifeCycleDescription,
            .UNIQUE_ID = source.UNIQUE_ID,
            .ObjectType = source.ObjectType,
            .Translations = source.Translations,
            .LocalizableProperties = source.LocalizableProperties,
            .LifeCycle = source.LifeCycle,
            .Status = source.Status,
            .Active = source.Active,
            .AllowModify = source.AllowModify,
            .StatusDescription = source.StatusDescription,
            .StatusStyle1 = source.StatusStyle1,
            .EffectiveFrom = source.EffectiveFrom,
            .EffectiveTill = source.EffectiveTill,
            .LogHistory = source.LogHistory
        }
        ' The returned header has no Regulations from source.
        Return target
    End Function

    ''' <summary>
    ''' Into-target SynonymHeaderDTO copy. It leaves any Regulations already on target untouched,
    ''' because it writes only header members.
    ''' </summary>
    Public Shared Function Copy(source As SynonymHeaderDTO, target As SynonymHeaderDTO, ParamArray counter() As Integer) As SynonymHeaderDTO
        counter = HandleCounter(counter)
        ' Returns Nothing before any assignment when ShouldBreak is true.
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing Then Return Nothing
        If target Is Nothing Then Return Nothing
        ' These assignments are the same member list, in the same order, as the initializer of the
        ' one-argument SynonymHeaderDTO copy.
        target.ID = source.ID
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ObjectType = source.ObjectType
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties
        target.LifeCycle = source.LifeCycle
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        target.StatusDescription = source.StatusDescription
        target.StatusStyle1 = source.StatusStyle1
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.LogHistory = source.LogHistory
        ' Returns the same target object the caller passed in.
        Return target
    End Function

    ''' <summary>
    ''' Builds a new SpecificationFullDTO from source. Material goes through Copy and every other
    ''' member is assigned directly, including the five context keys with their descriptions and the
    ''' collection properties at the end.
    ''' </summary>
    Public Shared Function Copy(source As SpecificationFullDTO) As SpecificationFullDTO
        ' A Nothing source returns Nothing before a new instance is constructed.
        If source Is Nothing Then Return Nothing
        ' The result is always a new object, even when every property turns out to be Nothing or a
        ' default value.
        Dim target As New SpecificationFullDTO
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.SpecificationValue = source.SpecificationValue
        target.Version = source.Version
        target.Description = source.Description
        target.FrameShortDescription = source.FrameShortDescription
        target.FrameDescription = source.FrameDescription
        target.LastStatusChange = source.LastStatusChange
        target.CreatedBy = source.CreatedBy
        target.CreatedByUserName = source.CreatedByUserName
        target.CreatedOn = source.CreatedOn
        target.FrameId = source.FrameId
        target.FrameVersion = source.FrameVersion
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.StatusStyle1 = source.StatusStyle1
        target.Comment = source.Comment
        target.LastComment = source.LastComment
        target.SP_Type = source.SP_Type
        target.TemplateShortDescription = source.TemplateShortDescription
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.MaterialId = source.MaterialId
        target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        target.Context = source.Context
        target.IsPhantom = source.IsPhantom
        target.ObjectType = source.ObjectType
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ModifyReason = source.ModifyReason
        target.PreActiveStatus = source.PreActiveStatus
        target.PEDLow = source.PEDLow
        target.PEDHigh = source.PEDHigh
        target.LifeCycle = source.LifeCycle
        target.AllowModify = source.AllowModify
        target.StatusDescription = source.StatusDescription
        target.Active = source.Active
        target.Status = source.Status
        target.ContextDescription = source.ContextDescription
        ' ContextKey1 to ContextKey5 and their five descriptions are copied as separate pairs.
        ' Copying one key without its matching description would leave target with a mismatched
        ' pair.
        target.ContextKey1 = source.ContextKey1
        target.ContextKey2 = source.ContextKey2
        target.ContextKey3 = source.ContextKey3
        target.ContextKey4 = source.ContextKey4
        target.ContextKey5 = source.ContextKey5
        target.ContextKey1Description = source.ContextKey1Description
        target.ContextKey2Description = source.ContextKey2Description
        target.ContextKey3Description = source.ContextKey3Description
        target.ContextKey4Description = source.ContextKey4Description
        target.ContextKey5Description = source.ContextKey5Description
        target.Information = source.Information
        target.HasDocumentsInInfofield = source.HasDocumentsInInfofield
        target.Level = source.Level
        target.IsFromExternalSystem = source.IsFromExternalSystem
        ' Material is the one member passed through another Copy overload, while MaterialId above
        ' is assigned directly. Whatever that overload returns for a Nothing Material is stored in
        ' target.Material.
        target.Material = Copy(source.Material)
        ' From here the collections are assigned directly and not copied, so target holds the same
        ' Attributes, InfoFields, AccessRights, InfoCards, Plants, Contexts and ConfigApprovals
        ' instances as source.
        target.Attributes = source.Attributes
        target.InfoFields = source.InfoFields
        target.AccessRights = source.AccessRights
        target.InfoCards = source.InfoCards
        target.Plants = source.Plants
        target.Contexts = source.Contexts
        target.ConfigApprovals = source.ConfigApprovals
        target.TransactionId = source.TransactionId
        ' TransactionId is set last, and then the populated instance is returned.
        Return target
    End Function

End Class
