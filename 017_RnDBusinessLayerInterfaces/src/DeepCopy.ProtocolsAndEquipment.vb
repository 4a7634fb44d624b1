' Copies report, study, protocol, e-mail and equipment data-transfer objects by assigning each
' listed property from a source object to a destination object, with one Copy overload per type.
' Most types have a pair of overloads. The one-argument form builds a new instance. The other form
' writes onto a caller-supplied target and takes an optional counter array. That second form runs
' the array through HandleCounter, asks ShouldBreak whether to stop, and only then checks for null
' inputs. Each Full type copies everything its Header counterpart copies plus further properties,
' and only the EquipmentFullDTO pair routes a property, AssignedDocument, through another Copy
' call.
Imports System.Security.AccessControl
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Shared.DTOs.Interfaces
Imports RnD.Model.EF

Partial Public Class DeepCopy

#Region "Report Header"
    ''' <summary>
    ''' Writes the seven listed properties of source onto an existing target and returns that same
    ''' target. ID and UNIQUE_ID are copied too, so afterwards target carries the source's
    ''' identifying values as well as its descriptive ones.
    ''' </summary>
    Public Shared Function Copy(ByVal source As ReportHeaderDTO, target As ReportHeaderDTO, ParamArray counter() As Integer) As ReportHeaderDTO

        ' Because counter is a ParamArray, callers may omit it, and it then arrives as a
        ' zero-length array. Copy(s, t) hands HandleCounter an empty array, while Copy(s, t, 3)
        ' hands it {3}. Whatever HandleCounter returns replaces the local counter, and that
        ' replacement is the array ShouldBreak examines.
        counter = HandleCounter(counter)

        ' A True from ShouldBreak returns Nothing before any property of target is written, so
        ' target keeps all its previous values. Callers get the same Nothing as for a null
        ' argument and cannot tell the two cases apart from the result.
        If ShouldBreak(counter) Then Return Nothing
        ' This check comes after the counter handling, so HandleCounter and ShouldBreak run even
        ' when source or target is Nothing. A null on either side yields Nothing instead of an
        ' exception from the property reads or writes below.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing


        ' Each target property receives the value read from the matching source property. No
        ' property here is routed through another Copy overload.
        target.ID = source.ID
        target.Version = source.Version
        target.Description = source.Description
        target.Command = source.Command
        target.ShortDescription = source.ShortDescription
        target.Sequence = source.Sequence
        target.UNIQUE_ID = source.UNIQUE_ID

        ' On success the caller gets back the very target it passed in, not a new object, so a
        ' non-Nothing result means the assignments above all ran.
        Return target
    End Function
#End Region
#Region "Study InfoCard"

    ''' <summary>
    ''' Builds a new StudyInfoCardDTO from source, or returns Nothing for a Nothing source. This
    ''' form takes no counter, so HandleCounter and ShouldBreak are never consulted and the copy
    ''' always runs for a non-null source.
    ''' </summary>
    Public Shared Function Copy(ByVal source As StudyInfoCardDTO) As StudyInfoCardDTO
        If source Is Nothing Then Return Nothing


        ' The new instance starts with the type's own defaults. Only the properties assigned below
        ' are overwritten, so any StudyInfoCardDTO property not named in this list keeps its
        ' default in the copy.
        Dim deep As New StudyInfoCardDTO

        deep.AllowModify = source.AllowModify
        deep.AccessRight = source.AccessRight
        deep.Study = source.Study
        deep.InfoCard = source.InfoCard
        deep.InfoCardShortDescription = source.InfoCardShortDescription
        deep.InfoCardNode = source.InfoCardNode
        deep.InfoProfileVersion = source.InfoProfileVersion
        deep.Description = source.Description
        deep.WinsizeX = source.WinsizeX
        deep.WinsizeY = source.WinsizeY
        deep.IsProtected = source.IsProtected
        deep.IsHidden = source.IsHidden
        deep.ManuallyAdded = source.ManuallyAdded
        deep.NextInfoField = source.NextInfoField
        deep.LastComment = source.LastComment
        deep.InfoCardClass = source.InfoCardClass
        deep.LogHistory = source.LogHistory
        deep.Active = source.Active
        deep.LifecycleVersion = source.LifecycleVersion
        deep.LifeCycle = source.LifeCycle
        deep.Status = source.Status
        deep.StatusDescription = source.StatusDescription
        deep.AllowModify = source.AllowModify



        Return deep
    End Function

    ''' <summary>
    ''' Sets on target the same properties, in the same order, as the one-argument form sets on its
    ''' new instance. Target properties outside this list keep their old values. A property added to
    ''' one of the two lists needs adding to the other, or the two overloads will produce different
    ''' results.
    ''' </summary>
    Public Shared Function Copy(ByVal source As StudyInfoCardDTO, target As StudyInfoCardDTO, ParamArray counter() As Integer) As StudyInfoCardDTO

        ' Same counter step as every target overload: the array returned by HandleCounter, not the
        ' one the caller passed, is what ShouldBreak tests.
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing


        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.Study = source.Study
        target.InfoCard = source.InfoCard
        target.InfoCardShortDescription = source.InfoCardShortDescription
        target.InfoCardNode = source.InfoCardNode
        target.InfoProfileVersion = source.InfoProfileVersion
        target.Description = source.Description
        target.WinsizeX = source.WinsizeX
        target.WinsizeY = source.WinsizeY
        target.IsProtected = source.IsProtected
        target.IsHidden = source.IsHidden
        target.ManuallyAdded = source.ManuallyAdded
        target.NextInfoField = source.NextInfoField
        target.LastComment = source.LastComment
        target.InfoCardClass = source.InfoCardClass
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

#Region "Study Cell Sample"

    ''' <summary>
    ''' Builds a new cell-sample DTO from ten properties: Study, the condition-set and time-point
    ''' nodes, Sequence, Sample and five location fields, including the location's start and end
    ''' dates. Unlike the header types, no ID or UNIQUE_ID property is copied. A Nothing source
    ''' gives Nothing.
    ''' </summary>
    Public Shared Function Copy(ByVal source As StudyCellSampleDTO) As StudyCellSampleDTO
        If source Is Nothing Then Return Nothing


        Dim deep As New StudyCellSampleDTO

        deep.Study = source.Study
        deep.ConditionSetNode = source.ConditionSetNode
        deep.TimePointNode = source.TimePointNode
        deep.Sequence = source.Sequence
        deep.Sample = source.Sample
        deep.Location = source.Location
        deep.LocationShortDescription = source.LocationShortDescription
        deep.LocationDescription = source.LocationDescription
        deep.LocationStartDate = source.LocationStartDate
        deep.LocationEndDate = source.LocationEndDate

        Return deep
    End Function

    ''' <summary>
    ''' Target form for the same ten properties. It returns Nothing without writing anything when
    ''' ShouldBreak says to stop or when either argument is Nothing; otherwise it returns target.
    ''' </summary>
    Public Shared Function Copy(ByVal source As StudyCellSampleDTO, target As StudyCellSampleDTO, ParamArray counter() As Integer) As StudyCellSampleDTO

        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing


        target.Study = source.Study
        target.ConditionSetNode = source.ConditionSetNode
        target.TimePointNode = source.TimePointNode
        target.Sequence = source.Sequence
        target.Sample = source.Sample
        target.Location = source.Location
        target.LocationShortDescription = source.LocationShortDescription
        target.LocationDescription = source.LocationDescription
        target.LocationStartDate = source.LocationStartDate
        target.LocationEndDate = source.LocationEndDate

        Return target
    End Function

#End Region

#Region "Protocol Header"
    ''' <summary>
    ''' Builds a new ProtocolHeaderDTO from access and status fields, ID and ObjectVersion, the
    ''' effective-from and effective-till dates, the description document and its version, frequency
    ''' settings, the last-scheduled values, study code mask and lifecycle, and the protocol's own
    ''' lifecycle. The ProtocolFullDTO overloads repeat this exact list, so a change here usually
    ''' needs the same change there.
    ''' </summary>
    Public Shared Function Copy(ByVal source As ProtocolHeaderDTO) As ProtocolHeaderDTO
        If source Is Nothing Then Return Nothing


        Dim deep As New ProtocolHeaderDTO

        deep.AllowModify = source.AllowModify
        deep.AccessRight = source.AccessRight
        deep.Status = source.Status
        deep.StatusDescription = source.StatusDescription
        deep.ID = source.ID
        deep.ObjectVersion = source.ObjectVersion
        deep.Active = source.Active
        deep.ShortDescription = source.ShortDescription
        deep.Description = source.Description
        deep.EffectiveFrom = source.EffectiveFrom
        deep.EffectiveTill = source.EffectiveTill
        deep.DescriptionDocument = source.DescriptionDocument
        deep.DescriptionDocumentVersion = source.DescriptionDocumentVersion
        deep.ConfirmUserId = source.ConfirmUserId
        deep.NumberOfPlannedStudies = source.NumberOfPlannedStudies
        ' The four frequency properties and the three Last properties are always copied together,
        ' so the copy never mixes one object's frequency settings with another object's
        ' last-scheduled values.
        deep.FrequencyType = source.FrequencyType
        deep.FrequencyValue = source.FrequencyValue
        deep.FrequencyUnit = source.FrequencyUnit
        deep.InvertFrequency = source.InvertFrequency
        deep.LastScheduled = source.LastScheduled
        deep.LastCount = source.LastCount
        deep.LastValue = source.LastValue
        deep.LabelFormat = source.LabelFormat
        deep.PlannedResponsible = source.PlannedResponsible
        deep.StudyCodeMask = source.StudyCodeMask
        deep.StudyLifeCycle = source.StudyLifeCycle
        deep.StudyLifeCycleVersion = source.StudyLifeCycleVersion
        deep.StatusStyle1 = source.StatusStyle1
        deep.InheritAttribute = source.InheritAttribute
        deep.LastComment = source.LastComment
        deep.LogHistory = source.LogHistory
        deep.LifeCycle = source.LifeCycle
        deep.LifecycleVersion = source.LifecycleVersion
        deep.LifeCycleDescription = source.LifeCycleDescription
        deep.AllowModify = source.AllowModify

        Return deep
    End Function

    ''' <summary>
    ''' Target form of the protocol header copy. It overwrites every property listed in the
    ''' one-argument form and leaves any other property of target as it was.
    ''' </summary>
    Public Shared Function Copy(ByVal source As ProtocolHeaderDTO, target As ProtocolHeaderDTO, ParamArray counter() As Integer) As ProtocolHeaderDTO

        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing


        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.ID = source.ID
        target.ObjectVersion = source.ObjectVersion
        target.Active = source.Active
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.DescriptionDocument = source.DescriptionDocument
        target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
        target.ConfirmUserId = source.ConfirmUserId
        target.NumberOfPlannedStudies = source.NumberOfPlannedStudies
        target.FrequencyType = source.FrequencyType
        target.FrequencyValue = source.FrequencyValue
        target.FrequencyUnit = source.FrequencyUnit
        target.InvertFrequency = source.InvertFrequency
        target.LastScheduled = source.LastScheduled
        target.LastCount = source.LastCount
        target.LastValue = source.LastValue
        target.LabelFormat = source.LabelFormat
        target.PlannedResponsible = source.PlannedResponsible
        target.StudyCodeMask = source.StudyCodeMask
        target.StudyLifeCycle = source.StudyLifeCycle
        target.StudyLifeCycleVersion = source.StudyLifeCycleVersion
        target.StatusStyle1 = source.StatusStyle1
        target.InheritAttribute = source.InheritAttribute
        target.LastComment = source.LastComment
        target.LogHistory = source.LogHistory
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.AllowModify = source.AllowModify

        Return target
    End Function

#End Region

#Region "Protocol Full"
    ''' <summary>
    ''' Starts with the same properties as the ProtocolHeaderDTO copy, in the same order, then adds
    ''' nine more from AccessRights to TimePoints. A Nothing source gives Nothing.
    ''' </summary>
    Public Shared Function Copy(ByVal source As ProtocolFullDTO) As ProtocolFullDTO
        If source Is Nothing Then Return Nothing


        Dim deep As New ProtocolFullDTO

        deep.AllowModify = source.AllowModify
        deep.AccessRight = source.AccessRight
        deep.Status = source.Status
        deep.StatusDescription = source.StatusDescription
        deep.ID = source.ID
        deep.ObjectVersion = source.ObjectVersion
        deep.Active = source.Active
        deep.ShortDescription = source.ShortDescription
        deep.Description = source.Description
        deep.EffectiveFrom = source.EffectiveFrom
        deep.EffectiveTill = source.EffectiveTill
        deep.DescriptionDocument = source.DescriptionDocument
        deep.DescriptionDocumentVersion = source.DescriptionDocumentVersion
        deep.ConfirmUserId = source.ConfirmUserId
        deep.NumberOfPlannedStudies = source.NumberOfPlannedStudies
        deep.FrequencyType = source.FrequencyType
        deep.FrequencyValue = source.FrequencyValue
        deep.FrequencyUnit = source.FrequencyUnit
        deep.InvertFrequency = source.InvertFrequency
        deep.LastScheduled = source.LastScheduled
        deep.LastCount = source.LastCount
        deep.LastValue = source.LastValue
        deep.LabelFormat = source.LabelFormat
        deep.PlannedResponsible = source.PlannedResponsible
        deep.StudyCodeMask = source.StudyCodeMask
        deep.StudyLifeCycle = source.StudyLifeCycle
        deep.StudyLifeCycleVersion = source.StudyLifeCycleVersion
        deep.StatusStyle1 = source.StatusStyle1
        deep.InheritAttribute = source.InheritAttribute
        deep.LastComment = source.LastComment
        deep.LogHistory = source.LogHistory
        deep.LifeCycle = source.LifeCycle
        deep.LifecycleVersion = source.LifecycleVersion
        deep.LifeCycleDescription = source.LifeCycleDescription
        deep.AllowModify = source.AllowModify
        ' Like the header properties, these nine are assigned straight from source; none is passed
        ' through a Copy overload, unlike AssignedDocument in the equipment overloads.
        deep.AccessRights = source.AccessRights
        deep.Attributes = source.Attributes
        deep.CellInfoProfiles = source.CellInfoProfiles
        deep.CellParameterProfiles = source.CellParameterProfiles
        deep.CellSampleTypes = source.CellSampleTypes
        deep.ConditionSets = source.ConditionSets
        deep.ConditionSetConditions = source.ConditionSetConditions
        deep.InfoProfiles = source.InfoProfiles
        deep.TimePoints = source.TimePoints

        Return deep
    End Function

    ''' <summary>
    ''' Target form of the full protocol copy. It writes the header properties and the nine extra
    ''' ones, so afterwards every listed property of target holds what the source property returned.
    ''' </summary>
    Public Shared Function Copy(ByVal source As ProtocolFullDTO, target As ProtocolFullDTO, ParamArray counter() As Integer) As ProtocolFullDTO

        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing


        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.ID = source.ID
        target.ObjectVersion = source.ObjectVersion
        target.Active = source.Active
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.DescriptionDocument = source.DescriptionDocument
        target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
        target.ConfirmUserId = source.ConfirmUserId
        target.NumberOfPlannedStudies = source.NumberOfPlannedStudies
        target.FrequencyType = source.FrequencyType
        target.FrequencyValue = source.FrequencyValue
        target.FrequencyUnit = source.FrequencyUnit
        target.InvertFrequency = source.InvertFrequency
        target.LastScheduled = source.LastScheduled
        target.LastCount = source.LastCount
        target.LastValue = source.LastValue
        target.LabelFormat = source.LabelFormat
        target.PlannedResponsible = source.PlannedResponsible
        target.StudyCodeMask = source.StudyCodeMask
        target.StudyLifeCycle = source.StudyLifeCycle
        target.StudyLifeCycleVersion = source.StudyLifeCycleVersion
        target.StatusStyle1 = source.StatusStyle1
        target.InheritAttribute = source.InheritAttribute
        target.LastComment = source.LastComment
        target.LogHistory = source.LogHistory
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.AllowModify = source.AllowModify
        ' The nine extra properties are set last, after every header-level property, with the same
        ' direct assignment.
        target.AccessRights = source.AccessRights
        target.Attributes = source.Attributes
        target.CellInfoProfiles = source.CellInfoProfiles
        target.CellParameterProfiles = source.CellParameterProfiles
        target.CellSampleTypes = source.CellSampleTypes
        target.ConditionSets = source.ConditionSets
        target.ConditionSetConditions = source.ConditionSetConditions
        target.InfoProfiles = source.InfoProfiles
        target.TimePoints = source.TimePoints

        Return target
    End Function

#End Region

#Region "Email data"
    ''' <summary>
    ''' Builds a new EmailDataDTO carrying the subject, body, priority and the To, Cc and Bcc
    ''' contact lists. A Nothing source gives Nothing.
    ''' </summary>
    Public Shared Function Copy(ByVal source As EmailDataDTO) As EmailDataDTO

        If source Is Nothing Then Return Nothing

        Dim deep As New EmailDataDTO

        deep.Subject = source.Subject
        deep.Body = source.Body
        deep.MailPriority = source.MailPriority
        ' The three contact lists are assigned as read from source rather than built up entry by
        ' entry.
        deep.ToContactList = source.ToContactList
        deep.CcContactList = source.CcContactList
        deep.BccContactList = source.BccContactList

        Return deep
    End Function

    ''' <summary>
    ''' Writes the same six e-mail properties onto target after the usual counter and null checks,
    ''' then returns target, or Nothing if either check stopped the copy.
    ''' </summary>
    Public Shared Function Copy(ByVal source As EmailDataDTO, target As EmailDataDTO, ParamArray counter() As Integer) As EmailDataDTO
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing


        target.Subject = source.Subject
        target.Body = source.Body
        target.MailPriority = source.MailPriority
        target.ToContactList = source.ToContactList
        target.CcContactList = source.CcContactList
        target.BccContactList = source.BccContactList

        Return target
    End Function
#End Region

#Region "EquipmentType Full"

    ''' <summary>
    ''' Builds a new EquipmentTypeFullDTO from the four header properties (ID, ShortDescription,
    ''' Description, UNIQUE_ID) plus Equipments, Translations and LocalizableProperties.
    ''' </summary>
    Public Shared Function Copy(ByVal source As EquipmentTypeFullDTO) As EquipmentTypeFullDTO
        If source Is Nothing Then Return Nothing

        Dim deep As New EquipmentTypeFullDTO

        deep.ID = source.ID
        deep.ShortDescription = source.ShortDescription
        deep.Description = source.Description
        deep.UNIQUE_ID = source.UNIQUE_ID
        ' The three Full-only properties are assigned directly; none goes through another Copy
        ' call.
        deep.Equipments = source.Equipments
        deep.Translations = source.Translations
        deep.LocalizableProperties = source.LocalizableProperties

        Return deep
    End Function

    ''' <summary>
    ''' Target form of the full equipment-type copy. It writes all seven properties, so target ends
    ''' with the source's identity fields and its three extra properties.
    ''' </summary>
    Public Shared Function Copy(ByVal source As EquipmentTypeFullDTO, target As EquipmentTypeFullDTO, ParamArray counter() As Integer) As EquipmentTypeFullDTO

        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing


        target.ID = source.ID
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.UNIQUE_ID = source.UNIQUE_ID
        target.Equipments = source.Equipments
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties
        Return target
    End Function

#End Region
#Region "EquipmentType Header"

    ''' <summary>
    ''' Header form of the equipment-type copy. It takes only the four identity and description
    ''' properties and none of Equipments, Translations or LocalizableProperties.
    ''' </summary>
    Public Shared Function Copy(ByVal source As EquipmentTypeHeaderDTO) As EquipmentTypeHeaderDTO
        If source Is Nothing Then Return Nothing


        Dim deep As New EquipmentTypeHeaderDTO

        deep.ID = source.ID
        deep.ShortDescription = source.ShortDescription
        deep.Description = source.Description
        deep.UNIQUE_ID = source.UNIQUE_ID

        Return deep
    End Function

    ''' <summary>
    ''' Target form of the equipment-type header copy. It writes the four header properties and
    ''' leaves everything else on target unchanged.
    ''' </summary>
    Public Shared Function Copy(ByVal source As EquipmentTypeHeaderDTO, target As EquipmentTypeHeaderDTO, ParamArray counter() As Integer) As EquipmentTypeHeaderDTO

        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing


        target.ID = source.ID
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.UNIQUE_ID = source.UNIQUE_ID
        Return target
    End Function

#End Region
#Region "Equipment Full"
    ''' <summary>
    ''' Builds a new EquipmentFullDTO in three steps. It first copies every property the
    ''' EquipmentHeaderDTO copy sets, then ten more from Attributes to MeasurementRanges, then
    ''' AssignedDocument. A Nothing source gives Nothing.
    ''' </summary>
    Public Shared Function Copy(ByVal source As EquipmentFullDTO) As EquipmentFullDTO
        If source Is Nothing Then Return Nothing


        Dim deep As New EquipmentFullDTO

        deep.AllowModify = source.AllowModify
        deep.AccessRight = source.AccessRight
        deep.ID = source.ID
        deep.ObjectVersion = source.ObjectVersion
        deep.ShortDescription = source.ShortDescription
        deep.Description = source.Description
        deep.Category = source.Category
        deep.CategoryDescription = source.CategoryDescription
        deep.UNIQUE_ID = source.UNIQUE_ID
        deep.StatusStyle1 = source.StatusStyle1
        deep.SerialNumber = source.SerialNumber
        deep.Location = source.Location
        deep.Supplier = source.Supplier
        ' Each cost is copied alongside its own unit property, InvestmentCost with
        ' InvestmentCostUnit and UsageCost with UsageCostUnit, so an amount always arrives with
        ' the unit read from the same source.
        deep.InvestmentCost = source.InvestmentCost
        deep.UsageCost = source.UsageCost
        deep.InvestmentCostUnit = source.InvestmentCostUnit
        deep.UsageCostUnit = source.UsageCostUnit
        deep.InstalationDate = source.InstalationDate
        deep.InServiceDate = source.InServiceDate
        deep.OperationalConditions = source.OperationalConditions
        deep.Usage = source.Usage
        deep.LogHistory = source.LogHistory
        deep.WarningLevel = source.WarningLevel
        deep.LastComment = source.LastComment
        deep.HasAnyChildren = source.HasAnyChildren
        deep.HasSOP = source.HasSOP
        deep.LifeCycle = source.LifeCycle
        deep.LifeCycleDescription = source.LifeCycleDescription
        deep.LifecycleVersion = source.LifecycleVersion
        deep.Active = source.Active
        deep.IsLocationActive = source.IsLocationActive
        deep.AllowModify = source.AllowModify
        deep.StatusDescription = source.StatusDescription
        deep.Status = source.Status
        deep.Comment = source.Comment
        ' From here to MeasurementRanges come the ten properties that the header overloads do not
        ' copy, each assigned directly.
        deep.Attributes = source.Attributes
        deep.AccessRights = source.AccessRights
        deep.EquipmentTypes = source.EquipmentTypes
        deep.DetailedProperties = source.DetailedProperties
        deep.Interventions = source.Interventions
        deep.Constants = source.Constants
        deep.Equipments = source.Equipments
        deep.Translations = source.Translations
        deep.LocalizableProperties = source.LocalizableProperties
        deep.MeasurementRanges = source.MeasurementRanges
        ' AssignedDocument is passed through another Copy overload, chosen at compile time by the
        ' property's declared type, here and in the overload that writes onto a target.
        deep.AssignedDocument = Copy(source.AssignedDocument)
        deep.LastComment = source.LastComment

        Return deep
    End Function
    ''' <summary>
    ''' Writes onto target after the counter and null checks. The nested Copy call for
    ''' AssignedDocument receives only the document, not the counter array, and
    ''' target.AssignedDocument is replaced by that call's result rather than filled in place.
    ''' </summary>
    Public Shared Function Copy(ByVal source As EquipmentFullDTO, target As EquipmentFullDTO, ParamArray counter() As Integer) As EquipmentFullDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing


        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.ObjectVersion = source.ObjectVersion
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.Category = source.Category
        target.CategoryDescription = source.CategoryDescription
        target.UNIQUE_ID = source.UNIQUE_ID
        target.StatusStyle1 = source.StatusStyle1
        target.SerialNumber = source.SerialNumber
        target.Location = source.Location
        target.Supplier = source.Supplier
        target.InvestmentCost = source.InvestmentCost
        target.UsageCost = source.UsageCost
        target.InvestmentCostUnit = source.InvestmentCostUnit
        target.UsageCostUnit = source.UsageCostUnit
        target.InstalationDate = source.InstalationDate
        target.InServiceDate = source.InServiceDate
        target.OperationalConditions = source.OperationalConditions
        target.Usage = source.Usage
        target.LogHistory = source.LogHistory
        target.WarningLevel = source.WarningLevel
        target.LastComment = source.LastComment
        target.HasAnyChildren = source.HasAnyChildren
        target.HasSOP = source.HasSOP
        target.LifeCycle = source.LifeCycle
        target.LifeCycleDescription = source.LifeCycleDescription
        target.LifecycleVersion = source.LifecycleVersion
        target.Active = source.Active
        target.IsLocationActive = source.IsLocationActive
        target.AllowModify = source.AllowModify
        target.StatusDescription = source.StatusDescription
        target.Status = source.Status
        target.Comment = source.Comment
        ' The ten Full-only properties follow the header-level ones in the same order as in the
        ' one-argument form.
        target.Attributes = source.Attributes
        target.AccessRights = source.AccessRights
        target.EquipmentTypes = source.EquipmentTypes
        target.DetailedProperties = source.DetailedProperties
        target.Interventions = source.Interventions
        target.Constants = source.Constants
        target.Equipments = source.Equipments
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties
        target.MeasurementRanges = source.MeasurementRanges
        ' As in the single-argument overload, the value goes through Copy.
        target.AssignedDocument = Copy(source.AssignedDocument)
        target.LastComment = source.LastComment

        Return target
    End Function

#End Region

#Region "Equipment Header"
    ''' <summary>
    ''' Builds a new EquipmentHeaderDTO from the same properties the Full copy sets before
    ''' Attributes. None of the Full-only properties and no AssignedDocument are copied. A Nothing
    ''' source gives Nothing.
    ''' </summary>
    Public Shared Function Copy(ByVal source As EquipmentHeaderDTO) As EquipmentHeaderDTO
        If source Is Nothing Then Return Nothing


        Dim deep As New EquipmentHeaderDTO

        deep.AllowModify = source.AllowModify
        deep.AccessRight = source.AccessRight
        deep.ID = source.ID
        deep.ObjectVersion = source.ObjectVersion
        deep.ShortDescription = source.ShortDescription
        deep.Description = source.Description
        deep.Category = source.Category
        deep.CategoryDescription = source.CategoryDescription
        deep.UNIQUE_ID = source.UNIQUE_ID
        deep.StatusStyle1 = source.StatusStyle1
        deep.SerialNumber = source.SerialNumber
        deep.Location = source.Location
        deep.Supplier = source.Supplier
        deep.InvestmentCost = source.InvestmentCost
        deep.UsageCost = source.UsageCost
        deep.InvestmentCostUnit = source.InvestmentCostUnit
        deep.UsageCostUnit = source.UsageCostUnit
        deep.InstalationDate = source.InstalationDate
        deep.InServiceDate = source.InServiceDate
        deep.OperationalConditions = source.OperationalConditions
        deep.Usage = source.Usage
        deep.LogHistory = source.LogHistory
        deep.WarningLevel = source.WarningLevel
        deep.LastComment = source.LastComment
        deep.HasAnyChildren = source.HasAnyChildren
        deep.HasSOP = source.HasSOP
        deep.LifeCycle = source.LifeCycle
        deep.LifeCycleDescription = source.LifeCycleDescription
        deep.LifecycleVersion = source.LifecycleVersion
        deep.Active = source.Active
        deep.IsLocationActive = source.IsLocationActive
        deep.AllowModify = source.AllowModify
        deep.StatusDescription = source.StatusDescription
        deep.Status = source.Status
        deep.Comment = source.Comment


        Return deep
    End Function

    ''' <summary>
    ''' Target form of the equipment header copy. Properties of target not in this list keep their
    ''' previous values, and the returned reference is target itself or Nothing.
    ''' </summary>
    Public Shared Function Copy(ByVal source As EquipmentHeaderDTO, target As EquipmentHeaderDTO, ParamArray counter() As Integer) As EquipmentHeaderDTO

        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing


        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.ObjectVersion = source.ObjectVersion
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.Category = source.Category
        target.CategoryDescription = source.CategoryDescription
        target.UNIQUE_ID = source.UNIQUE_ID
        target.StatusStyle1 = source.StatusStyle1
        target.SerialNumber = source.SerialNumber
        target.Location = source.Location
        target.Supplier = source.Supplier
        target.InvestmentCost = source.InvestmentCost
        target.UsageCost = source.UsageCost
        target.InvestmentCostUnit = source.InvestmentCostUnit
        target.UsageCostUnit = source.UsageCostUnit
        target.InstalationDate = source.InstalationDate
        target.InServiceDate = source.InServiceDate
        target.OperationalConditions = source.OperationalConditions
        target.Usage = source.Usage
        target.LogHistory = source.LogHistory
        target.WarningLevel = source.WarningLevel
        target.LastComment = source.LastComment
        target.HasAnyChildren = source.HasAnyChildren
        target.HasSOP = source.HasSOP
        target.LifeCycle = source.LifeCycle
        target.LifeCycleDescription = source.LifeCycleDescription
        target.LifecycleVersion = source.LifecycleVersion
        target.Active = source.Active
        target.IsLocationActive = source.IsLocationActive
        target.AllowModify = source.AllowModify
        target.StatusDescription = source.StatusDescription
        target.Status = source.Status
        target.Comment = source.Comment

        Return target
    End Function

#End Region

End Class
