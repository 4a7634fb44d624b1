' Copies properties between instances of several transfer types: transition authorizations,
' styles, document types, contexts, condition sets, training templates, users, request template
' sample types and study records. Each type has a static Copy overload that fills an existing
' target and returns it. Every type except TransitionAuthorizationDTO also has an overload that
' builds a fresh instance and returns Nothing for a Nothing source. Before touching the target,
' the target-filling form passes its counter through HandleCounter and asks ShouldBreak whether to
' stop. Nested values are assigned as they stand, except DocumentType and Contact in the
' one-argument forms, which go back through Copy.
Imports System.Dynamic
Imports System.Linq.Expressions
Imports System.Runtime.CompilerServices
Imports System.Security.Permissions
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.ReportModel
Imports RnD.Common
Imports RnD.Common.Wrapper.GlobalNamespace.Enumerations
Imports RnD.Model.EF

Partial Public Class DeepCopy


#Region "Copy"

#Region "TransitionAuthorizationDTO"

    ''' <summary>
    ''' Fills an existing TransitionAuthorizationDTO from source and returns that same target
    ''' instance. This type has only this overload, so a caller wanting a new object must create the
    ''' target itself. The counter is a ParamArray, so a call written as Copy(a, b) passes an empty
    ''' array, not Nothing.
    ''' </summary>
    Shared Function Copy(ByVal [source] As TransitionAuthorizationDTO, ByVal target As TransitionAuthorizationDTO, ParamArray counter() As Integer) As TransitionAuthorizationDTO

        ' The array HandleCounter returns replaces the caller's counter for the rest of this call.
        ' Every target-filling overload here repeats this step and the break check below.
        counter = HandleCounter(counter)
        ' The break check runs before the null check. When ShouldBreak says stop, the result is
        ' Nothing and the target keeps its old values, even if both arguments are valid.
        If ShouldBreak(counter) Then Return Nothing

        ' A Nothing on either side returns Nothing without writing anything. For example, Copy(s,
        ' Nothing) gives Nothing and leaves s unchanged, so callers cannot tell this case from a
        ' break.
        If (source Is Nothing) OrElse (target Is Nothing) Then Return Nothing

        ' From here on, each property is written straight from source to target with no
        ' conversion. The target ends up holding the source's values one by one.
        target.StatusFrom = source.StatusFrom
        target.StatusTo = source.StatusTo
        target.TransitionNumber = source.TransitionNumber
        target.AuthorizationType = source.AuthorizationType
        target.AuthorizationId = source.AuthorizationId
        target.Condition = source.Condition
        ' Users and UserProfiles are assigned directly rather than passed through a Copy overload.
        ' Whatever the setters do with them decides how far the target depends on the source's
        ' values.
        target.Users = source.Users
        target.UserProfiles = source.UserProfiles
        Return target

    End Function

#End Region

#Region "StyleDto"

    ''' <summary>
    ''' Builds a new StyleDto carrying the source's five style properties. A Nothing source returns
    ''' Nothing instead of an empty StyleDto.
    ''' </summary>
    Shared Function Copy(ByVal [source] As StyleDto) As StyleDto

        ' Returning Nothing here means a Nothing source is never turned into an empty object. The
        ' same rule holds in every one-argument overload below.
        If source Is Nothing Then Return Nothing
        Dim [result] As New StyleDto()

        [result].VisualStyle = source.VisualStyle
        [result].PropertyName = source.PropertyName
        [result].PropertyValue = source.PropertyValue
        [result].Sequence = source.Sequence
        ' PropertyValueOptions is assigned as it stands, like the four scalar style properties
        ' before it.
        [result].PropertyValueOptions = source.PropertyValueOptions
        Return [result]

    End Function

    ''' <summary>
    ''' Writes the same five StyleDto properties into an existing target and returns it. The result
    ''' is Nothing on a counter break or when either argument is Nothing.
    ''' </summary>
    Shared Function Copy(ByVal [source] As StyleDto, ByVal target As StyleDto, ParamArray counter() As Integer) As StyleDto

        ' The counter is processed exactly as in the TransitionAuthorizationDTO overload above. It
        ' is checked before any property is written.
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing

        ' With a Nothing target there is nowhere to write, so the method returns before any
        ' assignment.
        If (source Is Nothing) OrElse (target Is Nothing) Then Return Nothing


        target.VisualStyle = source.VisualStyle
        target.PropertyName = source.PropertyName
        target.PropertyValue = source.PropertyValue
        target.Sequence = source.Sequence
        target.PropertyValueOptions = source.PropertyValueOptions
        Return target

    End Function

#End Region

#Region "ObjectDocumentTypeDTO"

    ''' <summary>
    ''' Builds a new ObjectDocumentTypeDTO. It differs from the neighbouring one-argument copies
    ''' because its nested DocumentType goes through Copy instead of plain assignment.
    ''' </summary>
    Shared Function Copy(ByVal [source] As ObjectDocumentTypeDTO) As ObjectDocumentTypeDTO

        If source Is Nothing Then Return Nothing
        Dim [result] As New ObjectDocumentTypeDTO()

        ' Object and DocumentTypeId are plain assignments. Only DocumentType below takes a further
        ' Copy call.
        [result].Object = source.Object
        [result].DocumentTypeId = source.DocumentTypeId
        ' The overload chosen depends on the static type of source.DocumentType. If that value is
        ' Nothing, the matching one-argument Copy leaves the result's DocumentType as Nothing, as
        ' long as it follows the null rule used throughout this class.
        [result].DocumentType = Copy(source.DocumentType)

        Return [result]

    End Function

    ''' <summary>
    ''' Fills an existing ObjectDocumentTypeDTO and returns it, or returns Nothing on a counter
    ''' break or a Nothing argument.
    ''' </summary>
    Shared Function Copy(ByVal [source] As ObjectDocumentTypeDTO, ByVal target As ObjectDocumentTypeDTO, ParamArray counter() As Integer) As ObjectDocumentTypeDTO

        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing

        If (source Is Nothing) OrElse (target Is Nothing) Then Return Nothing


        target.Object = source.Object
        target.DocumentTypeId = source.DocumentTypeId
        ' Unlike the one-argument overload, this form assigns DocumentType directly instead of
        ' calling Copy on it. The two forms can therefore give different results for the same
        ' source.
        target.DocumentType = source.DocumentType
        Return target

    End Function

#End Region

#Region "ContextDTO"

    ''' <summary>
    ''' Builds a new ContextDTO from the source's six properties, including its filter type, custom
    ''' function, active flag and access right. A Nothing source gives Nothing.
    ''' </summary>
    Shared Function Copy(ByVal [source] As ContextDTO) As ContextDTO

        If source Is Nothing Then Return Nothing
        Dim [result] As New ContextDTO()

        [result].Context = source.Context
        [result].Description = source.Description
        [result].FilterType = source.FilterType
        [result].CustomFunction = source.CustomFunction
        [result].Active = source.Active
        [result].AccessRight = source.AccessRight
        Return [result]

    End Function

    ''' <summary>
    ''' Writes the six ContextDTO properties into an existing target and returns it. A counter break
    ''' or a Nothing argument returns Nothing, and in those cases the target is left as it was.
    ''' </summary>
    Shared Function Copy(ByVal [source] As ContextDTO, ByVal target As ContextDTO, ParamArray counter() As Integer) As ContextDTO

        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing

        If (source Is Nothing) OrElse (target Is Nothing) Then Return Nothing


        target.Context = source.Context
        target.Description = source.Description
        target.FilterType = source.FilterType
        target.CustomFunction = source.CustomFunction
        target.Active = source.Active
        target.AccessRight = source.AccessRight
        Return target

    End Function

#End Region

#Region "ConditionSetHeaderDTO"

    ''' <summary>
    ''' Builds a new ConditionSetHeaderDTO with only ID, ShortDescription and Description. These are
    ''' the three properties that ConditionSetFullDTO's copy below also starts with.
    ''' </summary>
    Shared Function Copy(ByVal [source] As ConditionSetHeaderDTO) As ConditionSetHeaderDTO

        If source Is Nothing Then Return Nothing
        Dim [result] As New ConditionSetHeaderDTO()

        [result].ID = source.ID
        [result].ShortDescription = source.ShortDescription
        [result].Description = source.Description
        Return [result]

    End Function

    ''' <summary>
    ''' Fills an existing ConditionSetHeaderDTO's three header properties and returns the target. It
    ''' returns Nothing on a counter break or a Nothing argument.
    ''' </summary>
    Shared Function Copy(ByVal [source] As ConditionSetHeaderDTO, ByVal target As ConditionSetHeaderDTO, ParamArray counter() As Integer) As ConditionSetHeaderDTO

        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing

        If (source Is Nothing) OrElse (target Is Nothing) Then Return Nothing


        target.ID = source.ID
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        Return target

    End Function

#End Region

#Region "ConditionSetFullDTO"

    ''' <summary>
    ''' Builds a new ConditionSetFullDTO, copying the header properties plus Attributes and
    ''' Conditions.
    ''' </summary>
    Shared Function Copy(ByVal [source] As ConditionSetFullDTO) As ConditionSetFullDTO

        If source Is Nothing Then Return Nothing
        Dim [result] As New ConditionSetFullDTO()

        [result].ID = source.ID
        [result].ShortDescription = source.ShortDescription
        [result].Description = source.Description
        ' Attributes and Conditions are assigned as they stand, with no Copy call. This differs
        ' from how DocumentType and Contact are handled elsewhere in this class.
        [result].Attributes = source.Attributes
        [result].Conditions = source.Conditions
        Return [result]

    End Function

    ''' <summary>
    ''' Fills an existing ConditionSetFullDTO with the header properties plus Attributes and
    ''' Conditions, and returns the target. It returns Nothing on a counter break or a Nothing
    ''' argument.
    ''' </summary>
    Shared Function Copy(ByVal [source] As ConditionSetFullDTO, ByVal target As ConditionSetFullDTO, ParamArray counter() As Integer) As ConditionSetFullDTO

        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing

        If (source Is Nothing) OrElse (target Is Nothing) Then Return Nothing


        target.ID = source.ID
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        ' As in the one-argument form, the two collections are written by direct assignment.
        target.Attributes = source.Attributes
        target.Conditions = source.Conditions
        Return target

    End Function

#End Region

#Region "TrainingTemplateDetailsDTO"

    ''' <summary>
    ''' Builds a new TrainingTemplateDetailsDTO from ID, TrainingVersion, ValidityInDays and
    ''' ReplanBeforeExpiration, all copied without change.
    ''' </summary>
    Shared Function Copy(ByVal [source] As TrainingTemplateDetailsDTO) As TrainingTemplateDetailsDTO

        If source Is Nothing Then Return Nothing
        Dim [result] As New TrainingTemplateDetailsDTO()

        [result].ID = source.ID
        [result].TrainingVersion = source.TrainingVersion
        [result].ValidityInDays = source.ValidityInDays
        [result].ReplanBeforeExpiration = source.ReplanBeforeExpiration
        Return [result]

    End Function

    ''' <summary>
    ''' Fills an existing TrainingTemplateDetailsDTO with the same four properties and returns it.
    ''' It returns Nothing on a counter break or when either argument is Nothing.
    ''' </summary>
    Shared Function Copy(ByVal [source] As TrainingTemplateDetailsDTO, ByVal target As TrainingTemplateDetailsDTO, ParamArray counter() As Integer) As TrainingTemplateDetailsDTO

        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing

        If (source Is Nothing) OrElse (target Is Nothing) Then Return Nothing


        target.ID = source.ID
        target.TrainingVersion = source.TrainingVersion
        target.ValidityInDays = source.ValidityInDays
        target.ReplanBeforeExpiration = source.ReplanBeforeExpiration
        Return target

    End Function

#End Region

#Region "UserFullDTO"

    ''' <summary>
    ''' Builds a new UserFullDTO. It copies the header-level properties and then the full-only
    ''' collections Attributes, UserProfiles, Tasks, Preferences, Fars and Competences. Contact is
    ''' the only property copied through a further Copy call.
    ''' </summary>
    Shared Function Copy(ByVal [source] As UserFullDTO) As UserFullDTO

        If source Is Nothing Then Return Nothing
        Dim [result] As New UserFullDTO()

        [result].AllowModify = source.AllowModify
        ' The cast to UserHeaderDTO makes the assignment target the AccessRight member that
        ' UserHeaderDTO declares, even if UserFullDTO declares its own member of that name. The
        ' value still comes from source.AccessRight as seen through UserFullDTO.
        CType([result], UserHeaderDTO).AccessRight = source.AccessRight
        [result].ID = source.ID
        [result].UserName = source.UserName
        [result].EffectiveFrom = source.EffectiveFrom
        [result].EffectiveTill = source.EffectiveTill
        [result].IsTemplate = source.IsTemplate
        [result].LogHistory = source.LogHistory
        [result].LanguageId = source.LanguageId
        [result].LifecycleVersion = source.LifecycleVersion
        [result].StatusStyle1 = source.StatusStyle1
        [result].NamedUser = source.NamedUser
        [result].External = source.External
        ' Contact goes through the Copy overload matching its static type instead of plain
        ' assignment. The target-filling overload below does not do this.
        [result].Contact = Copy(source.Contact)
        [result].Sequence = source.Sequence
        CType([result], UserHeaderDTO).AccessRight = source.AccessRight
        [result].ObjectType = source.ObjectType
        [result].AssignedLaunchpad = source.AssignedLaunchpad
        [result].LifeCycle = source.LifeCycle
        [result].Active = source.Active
        [result].Status = source.Status
        [result].StatusDescription = source.StatusDescription
        [result].AllowModify = source.AllowModify
        ' The collection properties from here down are assigned directly, not passed through Copy.
        [result].Attributes = source.Attributes
        [result].UserProfiles = source.UserProfiles
        [result].Tasks = source.Tasks
        [result].Preferences = source.Preferences
        [result].Fars = source.Fars
        [result].Competences = source.Competences
        Return [result]

    End Function

    ''' <summary>
    ''' Fills an existing UserFullDTO, in the same property order as the one-argument form, and
    ''' returns the target. It returns Nothing on a counter break or when either argument is
    ''' Nothing.
    ''' </summary>
    Shared Function Copy(ByVal [source] As UserFullDTO, ByVal target As UserFullDTO, ParamArray counter() As Integer) As UserFullDTO

        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing

        If (source Is Nothing) OrElse (target Is Nothing) Then Return Nothing

        target.AllowModify = source.AllowModify
        ' This goes through the UserHeaderDTO view for the same reason as in the one-argument
        ' form: it sets the AccessRight member UserHeaderDTO declares.
        CType(target, UserHeaderDTO).AccessRight = source.AccessRight
        target.ID = source.ID
        target.UserName = source.UserName
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.IsTemplate = source.IsTemplate
        target.LogHistory = source.LogHistory
        target.LanguageId = source.LanguageId
        target.LifecycleVersion = source.LifecycleVersion
        target.StatusStyle1 = source.StatusStyle1
        target.NamedUser = source.NamedUser
        target.External = source.External
        ' Here Contact is assigned directly. This is where the two UserFullDTO overloads part
        ' ways.
        target.Contact = source.Contact
        target.Sequence = source.Sequence
        CType(target, UserHeaderDTO).AccessRight = source.AccessRight
        target.ObjectType = source.ObjectType
        target.AssignedLaunchpad = source.AssignedLaunchpad
        target.LifeCycle = source.LifeCycle
        target.Active = source.Active
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.AllowModify = source.AllowModify
        target.Attributes = source.Attributes
        target.UserProfiles = source.UserProfiles
        target.Tasks = source.Tasks
        target.Preferences = source.Preferences
        target.Fars = source.Fars
        target.Competences = source.Competences

        Return target

    End Function

#End Region

#Region "UserHeaderDTO"

    ''' <summary>
    ''' Builds a new UserHeaderDTO with the same header properties the UserFullDTO copy writes.
    ''' Because overloads are picked by static type, a UserFullDTO held in a UserHeaderDTO variable
    ''' lands here and comes back as a plain UserHeaderDTO.
    ''' </summary>
    Shared Function Copy(ByVal [source] As UserHeaderDTO) As UserHeaderDTO

        If source Is Nothing Then Return Nothing
        Dim [result] As New UserHeaderDTO()

        [result].AllowModify = source.AllowModify
        [result].AccessRight = source.AccessRight
        [result].ID = source.ID
        [result].UserName = source.UserName
        [result].EffectiveFrom = source.EffectiveFrom
        [result].EffectiveTill = source.EffectiveTill
        [result].IsTemplate = source.IsTemplate
        [result].LogHistory = source.LogHistory
        [result].LanguageId = source.LanguageId
        [result].LifecycleVersion = source.LifecycleVersion
        [result].StatusStyle1 = source.StatusStyle1
        [result].NamedUser = source.NamedUser
        [result].External = source.External
        ' Contact is passed through Copy here as well, matching the one-argument UserFullDTO
        ' overload.
        [result].Contact = Copy(source.Contact)
        [result].Sequence = source.Sequence
        [result].AccessRight = source.AccessRight
        [result].ObjectType = source.ObjectType
        [result].AssignedLaunchpad = source.AssignedLaunchpad
        [result].LifeCycle = source.LifeCycle
        [result].Active = source.Active
        [result].Status = source.Status
        [result].StatusDescription = source.StatusDescription
        [result].AllowModify = source.AllowModify
        Return [result]

    End Function

    ''' <summary>
    ''' Fills an existing UserHeaderDTO and returns it. It returns Nothing on a counter break or a
    ''' Nothing argument. Only header properties are written, so a UserFullDTO passed as the target
    ''' keeps its collection properties.
    ''' </summary>
    Shared Function Copy(ByVal [source] As UserHeaderDTO, ByVal target As UserHeaderDTO, ParamArray counter() As Integer) As UserHeaderDTO

        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing

        If (source Is Nothing) OrElse (target Is Nothing) Then Return Nothing


        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.UserName = source.UserName
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.IsTemplate = source.IsTemplate
        target.LogHistory = source.LogHistory
        target.LanguageId = source.LanguageId
        target.LifecycleVersion = source.LifecycleVersion
        target.StatusStyle1 = source.StatusStyle1
        target.NamedUser = source.NamedUser
        target.External = source.External
        ' Contact is assigned directly, as in the target-filling UserFullDTO overload.
        target.Contact = source.Contact
        target.Sequence = source.Sequence
        target.AccessRight = source.AccessRight
        target.ObjectType = source.ObjectType
        target.AssignedLaunchpad = source.AssignedLaunchpad
        target.LifeCycle = source.LifeCycle
        target.Active = source.Active
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.AllowModify = source.AllowModify
        Return target

    End Function

#End Region

#Region "UserIdentificationDTO"

    ''' <summary>
    ''' Builds a new UserIdentificationDTO from ID, Username and the three name parts. A Nothing
    ''' source returns Nothing.
    ''' </summary>
    Shared Function Copy(ByVal [source] As UserIdentificationDTO) As UserIdentificationDTO

        If source Is Nothing Then Return Nothing
        Dim [result] As New UserIdentificationDTO()

        [result].ID = source.ID
        [result].Username = source.Username
        [result].FirstName = source.FirstName
        [result].MiddleName = source.MiddleName
        [result].LastName = source.LastName
        Return [result]

    End Function

    ''' <summary>
    ''' Fills an existing UserIdentificationDTO with ID, Username and the three name parts and
    ''' returns it. A counter break or a Nothing argument returns Nothing and leaves the target
    ''' unchanged.
    ''' </summary>
    Shared Function Copy(ByVal [source] As UserIdentificationDTO, ByVal target As UserIdentificationDTO, ParamArray counter() As Integer) As UserIdentificationDTO

        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing

        If (source Is Nothing) OrElse (target Is Nothing) Then Return Nothing


        target.ID = source.ID
        target.Username = source.Username
        target.FirstName = source.FirstName
        target.MiddleName = source.MiddleName
        target.LastName = source.LastName
        Return target

    End Function

#End Region

#Region "RequestTemplateSampleTypeHeaderDTO"

    ''' <summary>
    ''' Builds a new RequestTemplateSampleTypeHeaderDTO. It copies the template and sample-type
    ''' identifiers with their versions, context, descriptions, delay and ordering. It also copies
    ''' the frequency settings and the last-scheduled tracking values, all without change.
    ''' </summary>
    Shared Function Copy(ByVal [source] As RequestTemplateSampleTypeHeaderDTO) As RequestTemplateSampleTypeHeaderDTO

        If source Is Nothing Then Return Nothing
        Dim [result] As New RequestTemplateSampleTypeHeaderDTO()

        [result].RT = source.RT
        [result].Version = source.Version
        [result].ST = source.ST
        [result].ST_Version = source.ST_Version
        [result].SampleTypeContext = source.SampleTypeContext
        [result].SampleTypeContextDescription = source.SampleTypeContextDescription
        [result].Description = source.Description
        [result].ShortDescription = source.ShortDescription
        [result].Delay = source.Delay
        [result].Sequence = source.Sequence
        [result].Position = source.Position
        [result].FrequencyType = source.FrequencyType
        [result].FrequencyValue = source.FrequencyValue
        [result].FrequencyUnit = source.FrequencyUnit
        [result].InvertFrequency = source.InvertFrequency
        [result].LastScheduled = source.LastScheduled
        [result].LastCount = source.LastCount
        [result].LastValue = source.LastValue
        [result].InheritAttributes = source.InheritAttributes
        [result].NumberOfPlannedSamples = source.NumberOfPlannedSamples
        [result].UseCurrentVersion = source.UseCurrentVersion
        Return [result]

    End Function

    ''' <summary>
    ''' Fills an existing RequestTemplateSampleTypeHeaderDTO with the same properties, in the same
    ''' order, and returns it. It returns Nothing on a counter break or a Nothing argument.
    ''' </summary>
    Shared Function Copy(ByVal [source] As RequestTemplateSampleTypeHeaderDTO, ByVal target As RequestTemplateSampleTypeHeaderDTO, ParamArray counter() As Integer) As RequestTemplateSampleTypeHeaderDTO

        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing

        If (source Is Nothing) OrElse (target Is Nothing) Then Return Nothing

        target.RT = source.RT
        target.Version = source.Version
        target.ST = source.ST
        target.ST_Version = source.ST_Version
        target.SampleTypeContext = source.SampleTypeContext
        target.SampleTypeContextDescription = source.SampleTypeContextDescription
        target.Description = source.Description
        target.ShortDescription = source.ShortDescription
        target.Delay = source.Delay
        target.Sequence = source.Sequence
        target.Position = source.Position
        target.FrequencyType = source.FrequencyType
        target.FrequencyValue = source.FrequencyValue
        target.FrequencyUnit = source.FrequencyUnit
        target.InvertFrequency = source.InvertFrequency
        target.LastScheduled = source.LastScheduled
        target.LastCount = source.LastCount
        target.LastValue = source.LastValue
        target.InheritAttributes = source.InheritAttributes
        target.NumberOfPlannedSamples = source.NumberOfPlannedSamples
        target.UseCurrentVersion = source.UseCurrentVersion
        Return target

    End Function

#End Region

#Region "RequestTemplateSampleTypeFullDTO"

    ''' <summary>
    ''' Builds a new RequestTemplateSampleTypeFullDTO with every property the header copy writes,
    ''' plus Attributes at the end.
    ''' </summary>
    Shared Function Copy(ByVal [source] As RequestTemplateSampleTypeFullDTO) As RequestTemplateSampleTypeFullDTO

        If source Is Nothing Then Return Nothing
        Dim [result] As New RequestTemplateSampleTypeFullDTO()

        [result].RT = source.RT
        [result].Version = source.Version
        [result].ST = source.ST
        [result].ST_Version = source.ST_Version
        [result].SampleTypeContext = source.SampleTypeContext
        [result].SampleTypeContextDescription = source.SampleTypeContextDescription
        [result].Description = source.Description
        [result].ShortDescription = source.ShortDescription
        [result].Delay = source.Delay
        [result].Sequence = source.Sequence
        [result].Position = source.Position
        [result].FrequencyType = source.FrequencyType
        [result].FrequencyValue = source.FrequencyValue
        [result].FrequencyUnit = source.FrequencyUnit
        [result].InvertFrequency = source.InvertFrequency
        [result].LastScheduled = source.LastScheduled
        [result].LastCount = source.LastCount
        [result].LastValue = source.LastValue
        [result].InheritAttributes = source.InheritAttributes
        [result].NumberOfPlannedSamples = source.NumberOfPlannedSamples
        [result].UseCurrentVersion = source.UseCurrentVersion
        ' Attributes is the only addition over the header copy, and it is assigned directly.
        [result].Attributes = source.Attributes
        Return [result]

    End Function

    ''' <summary>
    ''' Fills an existing RequestTemplateSampleTypeFullDTO with the header properties plus
    ''' Attributes and returns it. It returns Nothing on a counter break or a Nothing argument.
    ''' </summary>
    Shared Function Copy(ByVal [source] As RequestTemplateSampleTypeFullDTO, ByVal target As RequestTemplateSampleTypeFullDTO, ParamArray counter() As Integer) As RequestTemplateSampleTypeFullDTO

        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing

        If (source Is Nothing) OrElse (target Is Nothing) Then Return Nothing

        target.RT = source.RT
        target.Version = source.Version
        target.ST = source.ST
        target.ST_Version = source.ST_Version
        target.SampleTypeContext = source.SampleTypeContext
        target.SampleTypeContextDescription = source.SampleTypeContextDescription
        target.Description = source.Description
        target.ShortDescription = source.ShortDescription
        target.Delay = source.Delay
        target.Sequence = source.Sequence
        target.Position = source.Position
        target.FrequencyType = source.FrequencyType
        target.FrequencyValue = source.FrequencyValue
        target.FrequencyUnit = source.FrequencyUnit
        target.InvertFrequency = source.InvertFrequency
        target.LastScheduled = source.LastScheduled
        target.LastCount = source.LastCount
        target.LastValue = source.LastValue
        target.InheritAttributes = source.InheritAttributes
        target.NumberOfPlannedSamples = source.NumberOfPlannedSamples
        target.UseCurrentVersion = source.UseCurrentVersion
        target.Attributes = source.Attributes
        Return target

    End Function

#End Region

#Region "StudyInfoFieldDTO"

    ''' <summary>
    ''' Builds a new StudyInfoFieldDTO. It copies the study, info card and info field identifiers,
    ''' field value and position, and the protected, mandatory and hidden flags. It also copies the
    ''' display settings and the lifecycle and status values.
    ''' </summary>
    Shared Function Copy(ByVal [source] As StudyInfoFieldDTO) As StudyInfoFieldDTO

        If source Is Nothing Then Return Nothing
        Dim [result] As New StudyInfoFieldDTO()

        [result].AllowModify = source.AllowModify
        [result].AccessRight = source.AccessRight
        [result].Study = source.Study
        [result].InfoCard = source.InfoCard
        [result].InfoCardNode = source.InfoCardNode
        [result].InfoField = source.InfoField
        [result].InfoFieldShortDescription = source.InfoFieldShortDescription
        [result].InfoFieldNode = source.InfoFieldNode
        [result].InfoFieldDefinitionVersion = source.InfoFieldDefinitionVersion
        [result].InfoFieldValue = source.InfoFieldValue
        [result].PositionX = source.PositionX
        [result].PositionY = source.PositionY
        [result].IsProtected = source.IsProtected
        [result].IsMandatory = source.IsMandatory
        [result].IsHidden = source.IsHidden
        [result].DisplayTitle = source.DisplayTitle
        [result].DisplayLength = source.DisplayLength
        [result].DisplayType = source.DisplayType
        [result].DisplayRows = source.DisplayRows
        [result].InfoFieldClass = source.InfoFieldClass
        [result].LogHistory = source.LogHistory
        [result].Active = source.Active
        [result].LifecycleVersion = source.LifecycleVersion
        [result].LifeCycle = source.LifeCycle
        [result].Status = source.Status
        [result].StatusDescription = source.StatusDescription
        [result].AllowModify = source.AllowModify
        Return [result]

    End Function

    ''' <summary>
    ''' Fills an existing StudyInfoFieldDTO with the same properties and returns it. It returns
    ''' Nothing on a counter break or when either argument is Nothing.
    ''' </summary>
    Shared Function Copy(ByVal [source] As StudyInfoFieldDTO, ByVal target As StudyInfoFieldDTO, ParamArray counter() As Integer) As StudyInfoFieldDTO

        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing

        If (source Is Nothing) OrElse (target Is Nothing) Then Return Nothing


        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.Study = source.Study
        target.InfoCard = source.InfoCard
        target.InfoCardNode = source.InfoCardNode
        target.InfoField = source.InfoField
        target.InfoFieldShortDescription = source.InfoFieldShortDescription
        target.InfoFieldNode = source.InfoFieldNode
        target.InfoFieldDefinitionVersion = source.InfoFieldDefinitionVersion
        target.InfoFieldValue = source.InfoFieldValue
        target.PositionX = source.PositionX
        target.PositionY = source.PositionY
        target.IsProtected = source.IsProtected
        target.IsMandatory = source.IsMandatory
        target.IsHidden = source.IsHidden
        target.DisplayTitle = source.DisplayTitle
        target.DisplayLength = source.DisplayLength
        target.DisplayType = source.DisplayType
        target.DisplayRows = source.DisplayRows
        target.InfoFieldClass = source.InfoFieldClass
        target.LogHistory = source.LogHistory
        target.Active = source.Active
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycle = source.LifeCycle
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.AllowModify = source.AllowModify
        Return target

    End Function

#End Region

#Region "StudyConditionSetDTO"

    ''' <summary>
    ''' Builds a new StudyConditionSetDTO from its study, condition set node and identifier,
    ''' descriptions and TimeZeroDate, all copied as they stand.
    ''' </summary>
    Shared Function Copy(ByVal [source] As StudyConditionSetDTO) As StudyConditionSetDTO

        If source Is Nothing Then Return Nothing
        Dim [result] As New StudyConditionSetDTO()

        [result].Study = source.Study
        [result].ConditionSetNode = source.ConditionSetNode
        [result].ConditionSet = source.ConditionSet
        [result].ConditionSetShortDescription = source.ConditionSetShortDescription
        [result].Description = source.Description
        [result].TimeZeroDate = source.TimeZeroDate
        Return [result]

    End Function

    ''' <summary>
    ''' Fills an existing StudyConditionSetDTO with the same six properties and returns the target.
    ''' A counter break or a Nothing argument returns Nothing and leaves the target untouched.
    ''' </summary>
    Shared Function Copy(ByVal [source] As StudyConditionSetDTO, ByVal target As StudyConditionSetDTO, ParamArray counter() As Integer) As StudyConditionSetDTO

        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing

        If (source Is Nothing) OrElse (target Is Nothing) Then Return Nothing


        target.Study = source.Study
        target.ConditionSetNode = source.ConditionSetNode
        target.ConditionSet = source.ConditionSet
        target.ConditionSetShortDescription = source.ConditionSetShortDescription
        target.Description = source.Description
        target.TimeZeroDate = source.TimeZeroDate
        Return target

    End Function

#End Region

#End Region

End Class
