Imports RnD.BusinessLayer.Interfaces.Attribute
Imports RnD.BusinessLayer.Interfaces.Common.Model
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.SCC.Model

Partial Public Class DeepCopy


#Region "InfoProfileFullDTO"
    ''' <summary>
    ''' Builds a new InfoProfileFullDTO from source's fields. A Nothing source gives Nothing, so
    ''' callers can pass an optional member straight through without checking it first.
    ''' </summary>
    Public Shared Function Copy(ByVal source As InfoProfileFullDTO) As InfoProfileFullDTO
        ' The check runs before the constructor, so no empty InfoProfileFullDTO is created when
        ' there is nothing to copy, and the caller gets Nothing back rather than a blank object.
        If source Is Nothing Then Return Nothing
        ' Built with the parameterless constructor, so any InfoProfileFullDTO member that is not
        ' in the assignment list below keeps whatever value that constructor gives it.
        Dim target As New InfoProfileFullDTO()

        ' Each scalar member is read from source once and written to the new object. Changing one
        ' of these later on the copy, for example setting target.Description to another string,
        ' leaves source.Description as it was.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        ' ID and UNIQUE_ID are both copied unchanged, so the new object carries the same identity
        ' values as source and is not given fresh keys.
        target.ID = source.ID
        target.ObjectVersion = source.ObjectVersion
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.Description = source.Description
        target.WinSizeX = source.WinSizeX
        target.WinSizeY = source.WinSizeY
        target.IsProtected = source.IsProtected
        target.IsHidden = source.IsHidden
        target.IsTemplate = source.IsTemplate
        target.InfoProfileClass = source.InfoProfileClass
        target.LogHistory = source.LogHistory
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.StatusStyle1 = source.StatusStyle1
        target.Sequence = source.Sequence
        target.IsCurrent = source.IsCurrent
        target.SampleLifeCycleID = source.SampleLifeCycleID
        target.ShortDescription = source.ShortDescription
        target.InheritAttribute = source.InheritAttribute
        target.IsCreatedAfterFixRendering = source.IsCreatedAfterFixRendering
        target.ImageLink = source.ImageLink
        target.LastComment = source.LastComment
        target.DisplayTitle = source.DisplayTitle
        target.StepStatus = source.StepStatus
        target.StatusDescription = source.StatusDescription
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        ' UNIQUE_ID is the last scalar member set before the five members that are assigned as
        ' they stand.
        target.UNIQUE_ID = source.UNIQUE_ID
        ' AccessRights, Attributes, InfoFieldDefinitions, Translations and LocalizableProperties
        ' are assigned as they stand. No Copy call is made on them.
        target.AccessRights = source.AccessRights
        target.Attributes = source.Attributes
        target.InfoFieldDefinitions = source.InfoFieldDefinitions
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties

        ' The returned object is new, but members assigned as they stand still point at whatever
        ' source points at. If Attributes holds a list object, adding an item through
        ' target.Attributes also shows up through source.Attributes.
        Return target
    End Function

    ''' <summary>
    ''' Writes source's fields onto the caller's target in place. The counter arguments bound how
    ''' deep nested copies may go.
    ''' </summary>
    Public Shared Function Copy(ByVal source As InfoProfileFullDTO,
                                     target As InfoProfileFullDTO, ParamArray counter() As Integer) As InfoProfileFullDTO

        ' ShouldBreak reads the array that HandleCounter returns, so these two lines cannot swap.
        ' Called with no counter arguments, counter arrives as an empty array, not Nothing.
        counter = HandleCounter(counter)
        ' The depth check comes before the null checks. Once it trips, the call returns Nothing
        ' and target is left unchanged, whatever the other arguments are.
        If ShouldBreak(counter) Then Return Nothing
        ' A Nothing source or target also returns Nothing before any field of target is written,
        ' so target is never partly updated by this path.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        ' Only the members in this list are written. Any other InfoProfileFullDTO member keeps the
        ' value target held before the call, so a reused target can end up mixing old and new
        ' values.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        ' ID is overwritten like every other member, so a target that held another profile's
        ' identity takes on source's ID after this call.
        target.ID = source.ID
        target.ObjectVersion = source.ObjectVersion
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.Description = source.Description
        target.WinSizeX = source.WinSizeX
        target.WinSizeY = source.WinSizeY
        target.IsProtected = source.IsProtected
        target.IsHidden = source.IsHidden
        target.IsTemplate = source.IsTemplate
        target.InfoProfileClass = source.InfoProfileClass
        target.LogHistory = source.LogHistory
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.StatusStyle1 = source.StatusStyle1
        target.Sequence = source.Sequence
        target.IsCurrent = source.IsCurrent
        target.SampleLifeCycleID = source.SampleLifeCycleID
        target.ShortDescription = source.ShortDescription
        target.InheritAttribute = source.InheritAttribute
        target.IsCreatedAfterFixRendering = source.IsCreatedAfterFixRendering
        target.ImageLink = source.ImageLink
        target.LastComment = source.LastComment
        target.DisplayTitle = source.DisplayTitle
        target.StepStatus = source.StepStatus
        target.StatusDescription = source.StatusDescription
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        target.UNIQUE_ID = source.UNIQUE_ID
        ' These five members are assigned as they stand, the same as in the one-argument overload.
        ' After the call, target refers to whatever source refers to for each of them.
        target.AccessRights = source.AccessRights
        target.Attributes = source.Attributes
        target.InfoFieldDefinitions = source.InfoFieldDefinitions
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties

        ' Returns the same instance the caller passed as target, not a new one. A Nothing return
        ' means nothing was written, but it does not show whether the depth check or a Nothing
        ' argument caused it.
        Return target
    End Function
#End Region
#Region "InterventionDTO"
    ''' <summary>
    ''' Every member, including Translations and LocalizableProperties, is assigned in the
    ''' initializer as it stands. None goes through Copy.
    ''' </summary>
    Public Shared Function Copy(ByVal source As InterventionDTO) As InterventionDTO
        ' The check comes before the initializer, so a Nothing source never reaches the member
        ' reads below, which would otherwise throw on the first source access.
        If source Is Nothing Then Return Nothing
        ' The With initializer runs right after the parameterless constructor and sets all forty
        ' listed members. Members not in the list keep their constructor values.
        Dim target As New InterventionDTO With {
        .EquipmentId = source.EquipmentId,
        .Version = source.Version,
        .InterventionId = source.InterventionId,
        .Sequence = source.Sequence,
        .Severity = source.Severity,
        .Description = source.Description,
        .CalValue = source.CalValue,
        .CalCost = source.CalCost,
        .CalTimeValue = source.CalTimeValue,
        .CalTimeUnit = source.CalTimeUnit,
        .FrequencyType = source.FrequencyType,
        .FrequencyValue = source.FrequencyValue,
        .FrequencyUnit = source.FrequencyUnit,
        .LastScheduled = source.LastScheduled,
        .LastCount = source.LastCount,
        .LastValue = source.LastValue,
        .GraceValue = source.GraceValue,
        .GraceUnit = source.GraceUnit,
        .WarningLevel = source.WarningLevel,
        .WarningUpfront = source.WarningUpfront,
        .WarningGrace = source.WarningGrace,
        .UpfrontValue = source.UpfrontValue,
        .UpfrontUnit = source.UpfrontUnit,
        .SampleType = source.SampleType,
        .SampleTypeVersion = source.SampleTypeVersion,
        .MethodDefinition = source.MethodDefinition,
        .MethodDefinitionVersion = source.MethodDefinitionVersion,
        .Sample = source.Sample,
        .ParameterGroup = source.ParameterGroup,
        .ParameterGroupNode = source.ParameterGroupNode,
        .Parameter = source.Parameter,
        .ParameterNode = source.ParameterNode,
        .Method = source.Method,
        .MethodNode = source.MethodNode,
        .EventId = source.EventId,
        .UpfrontEventId = source.UpfrontEventId,
        .GraceEventId = source.GraceEventId,
        .FrequencyCustomFunction = source.FrequencyCustomFunction,
        .Translations = source.Translations,
        .LocalizableProperties = source.LocalizableProperties
        }

        ' Returns a new InterventionDTO that is a distinct object from source, so replacing a
        ' member on one afterwards does not change the other.
        Return target
    End Function

    ''' <summary>
    ''' Same order as the InfoProfileFullDTO overload: update the counter, check depth, then check
    ''' for Nothing, all before target is touched.
    ''' </summary>
    Public Shared Function Copy(ByVal source As InterventionDTO,
                                     target As InterventionDTO, ParamArray counter() As Integer) As InterventionDTO

        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        ' The in-place list follows the same members and order as the initializer above. A member
        ' added to InterventionDTO has to be added to both overloads for them to keep producing
        ' the same result.
        target.EquipmentId = source.EquipmentId
        target.Version = source.Version
        target.InterventionId = source.InterventionId
        target.Sequence = source.Sequence
        target.Severity = source.Severity
        target.Description = source.Description
        target.CalValue = source.CalValue
        target.CalCost = source.CalCost
        target.CalTimeValue = source.CalTimeValue
        target.CalTimeUnit = source.CalTimeUnit
        target.FrequencyType = source.FrequencyType
        target.FrequencyValue = source.FrequencyValue
        target.FrequencyUnit = source.FrequencyUnit
        ' LastScheduled, LastCount and LastValue are taken as they stand, so the target carries
        ' source's most recent scheduling values and not its own earlier ones.
        target.LastScheduled = source.LastScheduled
        target.LastCount = source.LastCount
        target.LastValue = source.LastValue
        target.GraceValue = source.GraceValue
        target.GraceUnit = source.GraceUnit
        target.WarningLevel = source.WarningLevel
        target.WarningUpfront = source.WarningUpfront
        target.WarningGrace = source.WarningGrace
        target.UpfrontValue = source.UpfrontValue
        target.UpfrontUnit = source.UpfrontUnit
        target.SampleType = source.SampleType
        target.SampleTypeVersion = source.SampleTypeVersion
        target.MethodDefinition = source.MethodDefinition
        target.MethodDefinitionVersion = source.MethodDefinitionVersion
        target.Sample = source.Sample
        target.ParameterGroup = source.ParameterGroup
        target.ParameterGroupNode = source.ParameterGroupNode
        target.Parameter = source.Parameter
        target.ParameterNode = source.ParameterNode
        target.Method = source.Method
        target.MethodNode = source.MethodNode
        target.EventId = source.EventId
        target.UpfrontEventId = source.UpfrontEventId
        target.GraceEventId = source.GraceEventId
        target.FrequencyCustomFunction = source.FrequencyCustomFunction
        ' Translations and LocalizableProperties are assigned as they stand here too, so after the
        ' call target and source share whatever these two members refer to.
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties

        ' Returns the caller's own target instance. The caller should check for Nothing, because
        ' the early exits above return Nothing, not target.
        Return target
    End Function
#End Region
#Region "EnquiryFullDTO"
    ''' <summary>
    ''' The scalar fields match the EnquiryHeaderDTO overload. This one also carries Attributes,
    ''' InfoCards, InfoFields and AccessRights, assigned directly.
    ''' </summary>
    Public Shared Function Copy(ByVal source As SCC.Model.EnquiryFullDTO) As SCC.Model.EnquiryFullDTO
        ' The check comes before construction, so a Nothing enquiry gives Nothing and no empty
        ' SCC.Model.EnquiryFullDTO is built.
        If source Is Nothing Then Return Nothing
        ' The SCC.Model qualifier fixes which EnquiryFullDTO is meant among the imported model
        ' namespaces, and the same qualifier is used in the signature and the return type.
        Dim target As New SCC.Model.EnquiryFullDTO()

        ' The scalar fields are copied in the same order as in the EnquiryHeaderDTO overloads,
        ' which makes the two lists easy to compare when either type gains a member.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.Description = source.Description
        target.SpecificationID = source.SpecificationID
        target.SpecificationVersion = source.SpecificationVersion
        target.FrameID = source.FrameID
        target.FrameVersion = source.FrameVersion
        target.FrameShortDescription = source.FrameShortDescription
        target.CreatedBy = source.CreatedBy
        ' CreatedBy and CreatedOn are copied from source, not reset, so the copy reports the
        ' original creator and creation value.
        target.CreatedOn = source.CreatedOn
        target.Company = source.Company
        target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycle = source.LifeCycle
        target.Status = source.Status
        target.Active = source.Active
        target.StatusStyle1 = source.StatusStyle1
        target.AllowModify = source.AllowModify
        target.StatusDescription = source.StatusDescription
        target.ObjectType = source.ObjectType
        ' After the copy, target and source refer to the same Attributes, InfoCards, InfoFields
        ' and AccessRights values. Replacing target.InfoCards with another object does not affect
        ' source, but changing the contents of a shared object does.
        target.Attributes = source.Attributes
        target.InfoCards = source.InfoCards
        target.InfoFields = source.InfoFields
        target.AccessRights = source.AccessRights

        ' Returns a new enquiry object, separate from source, for its scalar members only. The
        ' four collection-style members are still shared with source.
        Return target
    End Function

    ''' <summary>
    ''' Same counter handling and early exits as the other in-place overloads. Target is written
    ''' only after all three checks pass.
    ''' </summary>
    Public Shared Function Copy(ByVal source As SCC.Model.EnquiryFullDTO,
                                     target As SCC.Model.EnquiryFullDTO, ParamArray counter() As Integer) As SCC.Model.EnquiryFullDTO

        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        ' This is the last early exit. Once the checks pass, every member in the list below is
        ' overwritten on the caller's target.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        ' The assignment list matches the one-argument overload above member for member, so
        ' building a new object and filling an existing one give the same member values.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.Description = source.Description
        target.SpecificationID = source.SpecificationID
        target.SpecificationVersion = source.SpecificationVersion
        target.FrameID = source.FrameID
        target.FrameVersion = source.FrameVersion
        target.FrameShortDescription = source.FrameShortDescription
        target.CreatedBy = source.CreatedBy
        target.CreatedOn = source.CreatedOn
        target.Company = source.Company
        target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycle = source.LifeCycle
        target.Status = source.Status
        target.Active = source.Active
        target.StatusStyle1 = source.StatusStyle1
        target.AllowModify = source.AllowModify
        target.StatusDescription = source.StatusDescription
        target.ObjectType = source.ObjectType
        ' These four members are assigned as they stand, as in the one-argument overload. Target
        ' ends up referring to the same objects as source for each of them.
        target.Attributes = source.Attributes
        target.InfoCards = source.InfoCards
        target.InfoFields = source.InfoFields
        target.AccessRights = source.AccessRights

        ' Returns the caller's target, now holding source's values for every listed member.
        ' Members of target outside this list are left untouched.
        Return target
    End Function
#End Region
#Region "EnquiryHeaderDTO"
    ''' <summary>
    ''' Copies the same scalar fields as the EnquiryFullDTO overload. It does not set Attributes,
    ''' InfoCards, InfoFields or AccessRights.
    ''' </summary>
    Public Shared Function Copy(ByVal source As SCC.Model.EnquiryHeaderDTO) As SCC.Model.EnquiryHeaderDTO
        ' The check comes before construction, so a Nothing header gives Nothing back rather than
        ' an empty SCC.Model.EnquiryHeaderDTO.
        If source Is Nothing Then Return Nothing
        ' Built with the parameterless constructor, so any header member not assigned below keeps
        ' its constructor value.
        Dim target As New SCC.Model.EnquiryHeaderDTO()

        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.Description = source.Description
        target.SpecificationID = source.SpecificationID
        target.SpecificationVersion = source.SpecificationVersion
        target.FrameID = source.FrameID
        target.FrameVersion = source.FrameVersion
        target.FrameShortDescription = source.FrameShortDescription
        target.CreatedBy = source.CreatedBy
        target.CreatedOn = source.CreatedOn
        target.Company = source.Company
        target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycle = source.LifeCycle
        target.Status = source.Status
        target.Active = source.Active
        target.StatusStyle1 = source.StatusStyle1
        target.AllowModify = source.AllowModify
        target.StatusDescription = source.StatusDescription
        target.ObjectType = source.ObjectType

        ' Returns a new header. Every member it sets holds a plain copy of source's value as it
        ' stood at the moment of the call.
        Return target
    End Function

    ''' <summary>
    ''' Same counter handling and early exits as the other in-place overloads.
    ''' </summary>
    Public Shared Function Copy(ByVal source As SCC.Model.EnquiryHeaderDTO,
                                     target As SCC.Model.EnquiryHeaderDTO, ParamArray counter() As Integer) As SCC.Model.EnquiryHeaderDTO

        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        ' After this line, source and target are both known to be non-Nothing and the depth check
        ' has passed, so the member reads and writes below do not hit a Nothing reference on
        ' either argument.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        ' The same member list and order as the one-argument header overload. A header member
        ' missing from this list keeps the value target already had.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.Description = source.Description
        target.SpecificationID = source.SpecificationID
        target.SpecificationVersion = source.SpecificationVersion
        target.FrameID = source.FrameID
        target.FrameVersion = source.FrameVersion
        target.FrameShortDescription = source.FrameShortDescription
        target.CreatedBy = source.CreatedBy
        target.CreatedOn = source.CreatedOn
        target.Company = source.Company
        target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycle = source.LifeCycle
        target.Status = source.Status
        target.Active = source.Active
        target.StatusStyle1 = source.StatusStyle1
        target.AllowModify = source.AllowModify
        target.StatusDescription = source.StatusDescription
        target.ObjectType = source.ObjectType

        ' Returns the caller's target, not a copy of it, so the argument and the return value are
        ' the same object when the call succeeds.
        Return target
    End Function
#End Region
#Region "SampleTypeSampleTypeHeaderDTO"
    ''' <summary>
    ''' Builds a new header with twenty fields, from ST through UseCurrentVersion. Any other member
    ''' keeps its constructor default.
    ''' </summary>
    Public Shared Function Copy(ByVal source As SampleTypeSampleTypeHeaderDTO) As SampleTypeSampleTypeHeaderDTO
        ' The check comes before the initializer, so the member reads inside it only run for a
        ' real source.
        If source Is Nothing Then Return Nothing
        ' ST, ST_Child and their version members are read as they stand. No Copy call follows
        ' them, so only these values are carried over, not any object they identify.
        Dim target As New SampleTypeSampleTypeHeaderDTO With {
        .ST = source.ST,
        .Version = source.Version,
        .ST_Child = source.ST_Child,
        .ST_Child_Version = source.ST_Child_Version,
        .Sequence = source.Sequence,
        .Position = source.Position,
        .NumberOfPlannedSamples = source.NumberOfPlannedSamples,
        .Delay = source.Delay,
        .DelayUnit = source.DelayUnit,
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
        .UseCurrentVersion = source.UseCurrentVersion
        }

        ' Returns a new header whose twenty listed members match source at the time of the call.
        Return target
    End Function

    ''' <summary>
    ''' Same counter handling and early exits as the other in-place overloads. The field list
    ''' matches the one-argument overload above.
    ''' </summary>
    Public Shared Function Copy(ByVal source As SampleTypeSampleTypeHeaderDTO,
                                     target As SampleTypeSampleTypeHeaderDTO, ParamArray counter() As Integer) As SampleTypeSampleTypeHeaderDTO

        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        ' Once the depth limit or a Nothing argument stops the call here, the caller's target
        ' keeps all twenty members exactly as they were.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        ' Assignments follow the initializer's order in the one-argument overload, so a member
        ' added to the type has to be added in both places to keep the two overloads in step.
        target.ST = source.ST
        target.Version = source.Version
        target.ST_Child = source.ST_Child
        target.ST_Child_Version = source.ST_Child_Version
        target.Sequence = source.Sequence
        target.Position = source.Position
        target.NumberOfPlannedSamples = source.NumberOfPlannedSamples
        target.Delay = source.Delay
        target.DelayUnit = source.DelayUnit
        target.FrequencyType = source.FrequencyType
        target.FrequencyValue = source.FrequencyValue
        target.FrequencyUnit = source.FrequencyUnit
        ' InvertFrequency is copied alongside the frequency members as a plain value, with no
        ' change to its meaning between source and target.
        target.InvertFrequency = source.InvertFrequency
        target.LastScheduled = source.LastScheduled
        target.LastCount = source.LastCount
        target.LastValue = source.LastValue
        target.InheritAttributes = source.InheritAttributes
        target.Description = source.Description
        target.ShortDescription = source.ShortDescription
        target.UseCurrentVersion = source.UseCurrentVersion

        ' Returns the caller's target with its twenty listed members now equal to source's.
        Return target
    End Function
#End Region
#Region "SampleTypeSampleTypeFullDTO"
    ''' <summary>
    ''' Copies exactly the same twenty fields as the SampleTypeSampleTypeHeaderDTO overload. Nothing
    ''' beyond that list is set on the new object.
    ''' </summary>
    Public Shared Function Copy(ByVal source As SampleTypeSampleTypeFullDTO) As SampleTypeSampleTypeFullDTO
        ' The check comes before the initializer, so a Nothing source yields Nothing and no
        ' SampleTypeSampleTypeFullDTO is constructed.
        If source Is Nothing Then Return Nothing
        ' This initializer lists the same twenty members in the same order as the header overload,
        ' so a full and a header copy of matching data agree on every member both set.
        Dim target As New SampleTypeSampleTypeFullDTO With {
        .ST = source.ST,
        .Version = source.Version,
        .ST_Child = source.ST_Child,
        .ST_Child_Version = source.ST_Child_Version,
        .Sequence = source.Sequence,
        .Position = source.Position,
        .NumberOfPlannedSamples = source.NumberOfPlannedSamples,
        .Delay = source.Delay,
        .DelayUnit = source.DelayUnit,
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
        .UseCurrentVersion = source.UseCurrentVersion
        }

        ' Returns a new full object. Any members the full type has beyond these twenty hold
        ' constructor defaults, not source's values.
        Return target
    End Function

    ''' <summary>
    ''' Same counter handling and early exits as the other in-place overloads. The field list is the
    ''' same twenty fields as the header version.
    ''' </summary>
    Public Shared Function Copy(ByVal source As SampleTypeSampleTypeFullDTO,
                                     target As SampleTypeSampleTypeFullDTO, ParamArray counter() As Integer) As SampleTypeSampleTypeFullDTO

        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        ' The same three-step gate as the other in-place overloads. Target stays unchanged
        ' whenever this line or the one before it returns Nothing.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        ' The twenty assignments mirror the one-argument full overload, so filling an existing
        ' target leaves it with the same listed values a fresh copy would have.
        target.ST = source.ST
        target.Version = source.Version
        target.ST_Child = source.ST_Child
        target.ST_Child_Version = source.ST_Child_Version
        target.Sequence = source.Sequence
        target.Position = source.Position
        target.NumberOfPlannedSamples = source.NumberOfPlannedSamples
        target.Delay = source.Delay
        target.DelayUnit = source.DelayUnit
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

        ' Returns the caller's target. Members outside the twenty listed keep whatever target held
        ' before the call.
        Return target
    End Function
#End Region
#Region "FormulationPriceDTO"
    ''' <summary>
    ''' MaterialObject is the only member passed through a one-argument Copy. All other members are
    ''' assigned as they stand. That inner Copy call carries no depth counter.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationPriceDTO) As FormulationPriceDTO
        ' The check comes before the initializer, so the nested Copy of MaterialObject below is
        ' only reached for a real source.
        If source Is Nothing Then Return Nothing
        ' Copy(source.MaterialObject) runs inside the initializer, with its overload chosen at
        ' compile time from MaterialObject's declared type. If that is FormulationMaterialDTO, a
        ' Nothing MaterialObject yields Nothing, and otherwise a new material is built along with
        ' its Parent chain.
        Dim target As New FormulationPriceDTO With {
        .ID = source.ID,
        .PriceType = source.PriceType,
        .PlantLO = source.PlantLO,
        .MinTotalForSolver = source.MinTotalForSolver,
        .MaxTotalForSolver = source.MaxTotalForSolver,
        .SolverObjective = source.SolverObjective,
        .MaterialObject = Copy(source.MaterialObject),
        .Price = source.Price,
        .Discount = source.Discount,
        .ContributedPrice = source.ContributedPrice,
        .RolledupPrice = source.RolledupPrice,
        .ResolvedPrice = source.ResolvedPrice,
        .PlantContext = source.PlantContext,
        .PriceTypeDescription = source.PriceTypeDescription,
        .MaterialUniqueID = source.MaterialUniqueID,
        .IsDynamic = source.IsDynamic,
        .DynamicPlant = source.DynamicPlant,
        .LogHistory = source.LogHistory
        }

        ' Returns a new price object. Its MaterialObject is a separate object from source's, while
        ' every other member holds source's value as it stands.
        Return target
    End Function

    ''' <summary>
    ''' Same counter handling and early exits as the other in-place overloads.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationPriceDTO,
                                     target As FormulationPriceDTO, ParamArray counter() As Integer) As FormulationPriceDTO

        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        ' Only after this check are both arguments known to be non-Nothing, so the plain member
        ' assignments below can run without a Nothing check on either side.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        ' The price members are copied one by one in the same order as the one-argument
        ' initializer, apart from the treatment of MaterialObject noted below.
        target.ID = source.ID
        target.PriceType = source.PriceType
        target.PlantLO = source.PlantLO
        target.MinTotalForSolver = source.MinTotalForSolver
        target.MaxTotalForSolver = source.MaxTotalForSolver
        target.SolverObjective = source.SolverObjective
        ' Unlike the one-argument overload, MaterialObject is assigned directly here and is not
        ' passed through Copy.
        target.MaterialObject = source.MaterialObject
        ' Price, Discount, ContributedPrice, RolledupPrice and ResolvedPrice are copied as they
        ' stand. None is recalculated here, so target shows exactly source's figures.
        target.Price = source.Price
        target.Discount = source.Discount
        target.ContributedPrice = source.ContributedPrice
        target.RolledupPrice = source.RolledupPrice
        target.ResolvedPrice = source.ResolvedPrice
        target.PlantContext = source.PlantContext
        target.PriceTypeDescription = source.PriceTypeDescription
        target.MaterialUniqueID = source.MaterialUniqueID
        target.IsDynamic = source.IsDynamic
        target.DynamicPlant = source.DynamicPlant
        target.LogHistory = source.LogHistory

        ' Returns the caller's target. Because MaterialObject was assigned directly, target and
        ' source now share the same MaterialObject.
        Return target
    End Function
#End Region
#Region "FormulationPriceValuesDTO"
    ''' <summary>
    ''' Sets the same first twelve members as the FormulationPriceDTO overload. PlantContext,
    ''' PriceTypeDescription, MaterialUniqueID, IsDynamic, DynamicPlant and LogHistory are not set.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationPriceValuesDTO) As FormulationPriceValuesDTO
        ' The check comes before the initializer, so a Nothing source returns Nothing and the
        ' nested Copy call is never made.
        If source Is Nothing Then Return Nothing
        ' The initializer sets the twelve shared price members. MaterialObject again goes through
        ' the one-argument Copy chosen by its declared type, so a non-Nothing MaterialObject
        ' becomes a separate object in the result.
        Dim target As New FormulationPriceValuesDTO With {
        .ID = source.ID,
        .PriceType = source.PriceType,
        .PlantLO = source.PlantLO,
        .MinTotalForSolver = source.MinTotalForSolver,
        .MaxTotalForSolver = source.MaxTotalForSolver,
        .SolverObjective = source.SolverObjective,
        .MaterialObject = Copy(source.MaterialObject),
        .Price = source.Price,
        .Discount = source.Discount,
        .ContributedPrice = source.ContributedPrice,
        .RolledupPrice = source.RolledupPrice,
        .ResolvedPrice = source.ResolvedPrice
        }

        ' Returns a new values object. Any member outside the twelve listed keeps its constructor
        ' default.
        Return target
    End Function

    ''' <summary>
    ''' Same counter handling and early exits as the other in-place overloads. It covers the same
    ''' twelve members as the one-argument overload above.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationPriceValuesDTO,
                                     target As FormulationPriceValuesDTO, ParamArray counter() As Integer) As FormulationPriceValuesDTO

        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        ' This is the last early exit. A Nothing source or target returns Nothing before any of
        ' the twelve members on target change.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        ' The twelve assignments cover the same members as the one-argument overload, with
        ' MaterialObject the only one handled differently.
        target.ID = source.ID
        target.PriceType = source.PriceType
        target.PlantLO = source.PlantLO
        target.MinTotalForSolver = source.MinTotalForSolver
        target.MaxTotalForSolver = source.MaxTotalForSolver
        target.SolverObjective = source.SolverObjective
        ' Unlike the one-argument overload, MaterialObject is assigned directly here and is not
        ' passed through Copy.
        target.MaterialObject = source.MaterialObject
        target.Price = source.Price
        target.Discount = source.Discount
        target.ContributedPrice = source.ContributedPrice
        target.RolledupPrice = source.RolledupPrice
        target.ResolvedPrice = source.ResolvedPrice

        ' Returns the caller's target, now holding source's twelve listed values.
        Return target
    End Function
#End Region
#Region "FormulationMaterialDTO"
    ''' <summary>
    ''' Builds a new FormulationMaterialDTO. Parent is the only member passed through Copy. Every
    ''' other member, collections included, is assigned as it stands.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationMaterialDTO) As FormulationMaterialDTO
        ' The check comes before construction, and it is also what ends the recursion through
        ' Parent: a Nothing Parent returns here, which stops the chain.
        If source Is Nothing Then Return Nothing
        ' Built with the parameterless constructor, so any FormulationMaterialDTO member not in
        ' the list below keeps its constructor value.
        Dim target As New FormulationMaterialDTO

        ' Request, MaterialUniqueID and Order are taken as they stand, so the copy keeps source's
        ' identifiers and position.
        target.Request = source.Request
        target.MaterialUniqueID = source.MaterialUniqueID
        target.Order = source.Order
        target.ParentUniqueId = source.ParentUniqueId
        ' Parent goes through a one-argument Copy instead of being assigned. No depth counter
        ' travels with this call, so ShouldBreak plays no part in how far it reaches.
        ' ParentUniqueId above is copied as a plain value alongside it.
        target.Parent = Copy(source.Parent)
        ' Level is copied as a plain value and is not recomputed from the copied Parent chain, so
        ' it stays whatever source recorded.
        target.Level = source.Level
        target.Specification = source.Specification
        target.SpecificationUniqueId = source.SpecificationUniqueId
        target.SpecificationVersion = source.SpecificationVersion
        target.SpecificationStatus = source.SpecificationStatus
        target.SpecificationStatusColor = source.SpecificationStatusColor
        target.MaterialValue = source.MaterialValue
        target.Description = source.Description
        target.MinQuantityForSolver = source.MinQuantityForSolver
        target.MaxQuantityForSolver = source.MaxQuantityForSolver
        ' Quantity, RescaledQuantity, RelativeQuantity and RolledupQuantity are copied as they
        ' stand. None is derived here, so the copy shows the same quantities even if its Parent
        ' chain differs from source's.
        target.Quantity = source.Quantity
        target.RescaledQuantity = source.RescaledQuantity
        target.RelativeQuantity = source.RelativeQuantity
        target.RolledupQuantity = source.RolledupQuantity
        target.Unit = source.Unit
        target.IsMakeUp = source.IsMakeUp
        target.IsPinned = source.IsPinned
        target.ItemChanged = source.ItemChanged
        target.LogHistory = source.LogHistory
        target.AddedByUser = source.AddedByUser
        target.RefreshedByUser = source.RefreshedByUser
        ' Children, Parameters, CalculatedParameters, Components, RolledupComponents, Attributes
        ' and Prices are assigned directly. None of them goes through Copy.
        target.Children = source.Children
        target.Parameters = source.Parameters
        target.CalculatedParameters = source.CalculatedParameters
        target.Components = source.Components
        target.RolledupComponents = source.RolledupComponents
        target.Attributes = source.Attributes
        target.ImageLink = source.ImageLink
        ' Prices is assigned as it stands, so the copy and source share the same Prices value, and
        ' any price objects inside it keep their own MaterialObject references.
        target.Prices = source.Prices

        ' Returns a new material whose Parent, when present, is also new, while its collections
        ' are shared with source.
        Return target
    End Function

    ''' <summary>
    ''' Same counter handling and early exits as the other in-place overloads. Target is written
    ''' only after the depth and Nothing checks pass.
    ''' </summary>
    Public Shared Function Copy(ByVal source As FormulationMaterialDTO,
                                     target As FormulationMaterialDTO, ParamArray counter() As Integer) As FormulationMaterialDTO

        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        ' If either check returns Nothing, none of target's members change, including Parent and
        ' the shared collections.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        ' Assignments follow the one-argument overload's order, so the two stay easy to compare,
        ' and the Parent line is the one place where they behave differently.
        target.Request = source.Request
        target.MaterialUniqueID = source.MaterialUniqueID
        target.Order = source.Order
        target.ParentUniqueId = source.ParentUniqueId
        ' Unlike the one-argument overload, Parent is assigned directly here and is not passed
        ' through Copy.
        target.Parent = source.Parent
        target.Level = source.Level
        target.Specification = source.Specification
        target.SpecificationUniqueId = source.SpecificationUniqueId
        target.SpecificationVersion = source.SpecificationVersion
        target.SpecificationStatus = source.SpecificationStatus
        target.SpecificationStatusColor = source.SpecificationStatusColor
        target.MaterialValue = source.MaterialValue
        target.Description = source.Description
        target.MinQuantityForSolver = source.MinQuantityForSolver
        target.MaxQuantityForSolver = source.MaxQuantityForSolver
        target.Quantity = source.Quantity
        target.RescaledQuantity = source.RescaledQuantity
        target.RelativeQuantity = source.RelativeQuantity
        target.RolledupQuantity = source.RolledupQuantity
        target.Unit = source.Unit
        target.IsMakeUp = source.IsMakeUp
        target.IsPinned = source.IsPinned
        target.ItemChanged = source.ItemChanged
        target.LogHistory = source.LogHistory
        target.AddedByUser = source.AddedByUser
        target.RefreshedByUser = source.RefreshedByUser
        ' Children and the other collections are assigned as they stand here too, so target and
        ' source share them after the call.
        target.Children = source.Children
        target.Parameters = source.Parameters
        target.CalculatedParameters = source.CalculatedParameters
        target.Components = source.Components
        target.RolledupComponents = source.RolledupComponents
        target.Attributes = source.Attributes
        target.ImageLink = source.ImageLink
        target.Prices = source.Prices

        ' Returns the caller's target. Its Parent now refers to source's Parent object itself, not
        ' to a copy of it.
        Return target
    End Function
#End Region
End Class
