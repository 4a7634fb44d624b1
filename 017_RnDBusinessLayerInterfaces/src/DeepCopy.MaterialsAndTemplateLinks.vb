' Copies material, formulation-favorite, access-right and template-link DTOs property by property,
' with two Copy overloads for each type. The one-argument form creates a new instance and fills it
' from the source. The three-argument form writes the same properties into an object the caller
' supplies and returns that object. Before it checks its arguments, the three-argument form passes
' its optional counter array through HandleCounter and asks ShouldBreak whether to stop. A stop or
' a missing argument therefore both give Nothing and leave the target unchanged. Each property is
' assigned directly, and no nested Copy overload is called for any of them.
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model

Partial Public Class DeepCopy

    ''' <summary>
    ''' Builds a new MaterialDTO and assigns its seventeen listed properties from the source. The
    ''' result is a separate MaterialDTO instance, but the property values themselves are copied
    ''' only by plain assignment. The type is written with its Belmebex.Model qualifier here, while
    ''' the other DTO types resolve through the Imports at the top.
    ''' </summary>
    Public Shared Function Copy(source As Belmebex.Model.MaterialDTO) As Belmebex.Model.MaterialDTO
        ' A null source gives back Nothing and allocates nothing, so callers can pass an optional
        ' DTO straight through without checking it first.
        If source Is Nothing Then : Return Nothing : End If
        Dim clone As New Belmebex.Model.MaterialDTO()
        clone.ID = source.ID
        clone.MaterialValue = source.MaterialValue
        clone.Description = source.Description
        clone.BaseUom = source.BaseUom
        clone.MaterialSource = source.MaterialSource
        clone.BaseConvFactor = source.BaseConvFactor
        clone.BaseToUnit = source.BaseToUnit
        clone.DateImported = source.DateImported
        clone.IsActive = source.IsActive
        ' Plants, Attributes, Translations, LocalizableProperties and LogHistory are assigned as
        ' they stand, with no Copy call. If any of them is a reference type, the clone and the
        ' source hold the same object, and changing its contents through one is visible through
        ' the other.
        clone.Plants = source.Plants
        clone.Attributes = source.Attributes
        clone.Translations = source.Translations
        clone.LocalizableProperties = source.LocalizableProperties
        clone.LogHistory = source.LogHistory
        clone.BaseQuantity = source.BaseQuantity
        clone.StatusStyle1 = source.StatusStyle1
        clone.ModifyReason = source.ModifyReason
        Return clone
    End Function

    ''' <summary>
    ''' Overwrites an existing MaterialDTO with the source's seventeen properties instead of
    ''' allocating a new one. The counter argument is a ParamArray, so callers may leave it out;
    ''' Visual Basic then passes an empty array rather than Nothing.
    ''' </summary>
    Public Shared Function Copy(source As Belmebex.Model.MaterialDTO, target As Belmebex.Model.MaterialDTO, ParamArray counter() As Integer) As Belmebex.Model.MaterialDTO
        ' The array returned by HandleCounter replaces the local parameter, and ShouldBreak on the
        ' next line sees that returned array, not the one the caller passed.
        counter = HandleCounter(counter)
        ' The stop test runs before the null test, so a stop gives Nothing even when source and
        ' target are both present. The caller cannot tell this Nothing apart from the one a
        ' missing argument produces.
        If ShouldBreak(counter) Then : Return Nothing : End If
        ' OrElse stops at the first null. If either argument is Nothing, the method returns
        ' Nothing before writing anything, so a present target is left exactly as it was.
        If source Is Nothing OrElse target Is Nothing Then : Return Nothing : End If


        target.ID = source.ID
        target.MaterialValue = source.MaterialValue
        target.Description = source.Description
        target.BaseUom = source.BaseUom
        target.MaterialSource = source.MaterialSource
        target.BaseConvFactor = source.BaseConvFactor
        target.BaseToUnit = source.BaseToUnit
        target.DateImported = source.DateImported
        target.IsActive = source.IsActive
        ' As in the one-argument overload, these five properties are assigned as they stand. The
        ' target then holds the source's values for them, not copies made by a nested Copy call.
        target.Plants = source.Plants
        target.Attributes = source.Attributes
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties
        target.LogHistory = source.LogHistory
        target.BaseQuantity = source.BaseQuantity
        target.StatusStyle1 = source.StatusStyle1
        target.ModifyReason = source.ModifyReason

        ' Returns the same target reference it was given, so `Copy(a, b) Is b` holds whenever
        ' neither argument is Nothing and ShouldBreak did not stop the call.
        Return target
    End Function
    ''' <summary>
    ''' Clones the header form of a parameter-definition-to-method-definition link by assigning
    ''' twenty-seven properties. The Full form below uses the same list and adds Attributes, so a
    ''' property added here usually needs adding to both Full overloads as well.
    ''' </summary>
    Public Shared Function Copy(source As ParameterDefinitionMethodDefinitionHeaderDTO) As ParameterDefinitionMethodDefinitionHeaderDTO
        ' A null source returns Nothing without creating a DTO.
        If source Is Nothing Then : Return Nothing : End If
        Dim clone As New ParameterDefinitionMethodDefinitionHeaderDTO()
        clone.PR = source.PR
        clone.Version = source.Version
        clone.Sequence = source.Sequence
        clone.Position = source.Position
        clone.NrMeasure = source.NrMeasure
        clone.Unit = source.Unit
        clone.Format = source.Format
        clone.Delay = source.Delay
        clone.DelayUnit = source.DelayUnit
        clone.AllowAdd = source.AllowAdd
        clone.IsPP = source.IsPP
        clone.FrequencyType = source.FrequencyType
        clone.FrequencyValue = source.FrequencyValue
        clone.FrequencyUnit = source.FrequencyUnit
        clone.InvertFrequency = source.InvertFrequency
        clone.LastScheduled = source.LastScheduled
        clone.LastCount = source.LastCount
        clone.LastValue = source.LastValue
        clone.InheritAttributes = source.InheritAttributes
        ' MT, MT_Version and MTNrMeasure are copied alongside the PR and Version pair, so the
        ' clone keeps both sides of the link under the same names.
        clone.MT = source.MT
        clone.MT_Version = source.MT_Version
        clone.MTNrMeasure = source.MTNrMeasure
        clone.IgnoreOther = source.IgnoreOther
        clone.Accuracy = source.Accuracy
        clone.Description = source.Description
        clone.ShortDescription = source.ShortDescription
        clone.UseCurrentVersion = source.UseCurrentVersion
        Return clone
    End Function

    ''' <summary>
    ''' Writes the twenty-seven header properties into the target and returns it. It follows the
    ''' same counter, stop and null order as every other three-argument overload in this class.
    ''' </summary>
    Public Shared Function Copy(source As ParameterDefinitionMethodDefinitionHeaderDTO, target As ParameterDefinitionMethodDefinitionHeaderDTO, ParamArray counter() As Integer) As ParameterDefinitionMethodDefinitionHeaderDTO
        ' The counter passes through HandleCounter before anything else, so the stop decision on
        ' the next line is made on that returned array.
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then : Return Nothing : End If
        ' If either argument is null, the method gives Nothing and the target keeps all its
        ' earlier values.
        If source Is Nothing OrElse target Is Nothing Then : Return Nothing : End If


        target.PR = source.PR
        target.Version = source.Version
        target.Sequence = source.Sequence
        target.Position = source.Position
        target.NrMeasure = source.NrMeasure
        target.Unit = source.Unit
        target.Format = source.Format
        target.Delay = source.Delay
        target.DelayUnit = source.DelayUnit
        target.AllowAdd = source.AllowAdd
        target.IsPP = source.IsPP
        target.FrequencyType = source.FrequencyType
        target.FrequencyValue = source.FrequencyValue
        target.FrequencyUnit = source.FrequencyUnit
        target.InvertFrequency = source.InvertFrequency
        target.LastScheduled = source.LastScheduled
        target.LastCount = source.LastCount
        target.LastValue = source.LastValue
        target.InheritAttributes = source.InheritAttributes
        target.MT = source.MT
        target.MT_Version = source.MT_Version
        target.MTNrMeasure = source.MTNrMeasure
        target.IgnoreOther = source.IgnoreOther
        target.Accuracy = source.Accuracy
        target.Description = source.Description
        target.ShortDescription = source.ShortDescription
        target.UseCurrentVersion = source.UseCurrentVersion

        ' Returns the caller's own target instance, now carrying the source's header values.
        Return target
    End Function
    ''' <summary>
    ''' Clones the Full form of the same link. It assigns the twenty-seven header properties in the
    ''' same order as the header overload, then Attributes, for twenty-eight in all.
    ''' </summary>
    Public Shared Function Copy(source As ParameterDefinitionMethodDefinitionFullDTO) As ParameterDefinitionMethodDefinitionFullDTO
        ' Nothing in gives Nothing out, matching the other one-argument overloads.
        If source Is Nothing Then : Return Nothing : End If
        Dim clone As New ParameterDefinitionMethodDefinitionFullDTO()
        clone.PR = source.PR
        clone.Version = source.Version
        clone.Sequence = source.Sequence
        clone.Position = source.Position
        clone.NrMeasure = source.NrMeasure
        clone.Unit = source.Unit
        clone.Format = source.Format
        clone.Delay = source.Delay
        clone.DelayUnit = source.DelayUnit
        clone.AllowAdd = source.AllowAdd
        clone.IsPP = source.IsPP
        clone.FrequencyType = source.FrequencyType
        clone.FrequencyValue = source.FrequencyValue
        clone.FrequencyUnit = source.FrequencyUnit
        clone.InvertFrequency = source.InvertFrequency
        clone.LastScheduled = source.LastScheduled
        clone.LastCount = source.LastCount
        clone.LastValue = source.LastValue
        clone.InheritAttributes = source.InheritAttributes
        clone.MT = source.MT
        clone.MT_Version = source.MT_Version
        clone.MTNrMeasure = source.MTNrMeasure
        clone.IgnoreOther = source.IgnoreOther
        clone.Accuracy = source.Accuracy
        clone.Description = source.Description
        clone.ShortDescription = source.ShortDescription
        clone.UseCurrentVersion = source.UseCurrentVersion
        ' Attributes is the only property the Full form adds over the header. It is assigned
        ' directly, with no Copy call, so whatever the source holds there is placed on the clone
        ' as is.
        clone.Attributes = source.Attributes
        Return clone
    End Function

    ''' <summary>
    ''' In-place version of the Full copy. It writes the same twenty-eight properties as the
    ''' one-argument form, ending with Attributes.
    ''' </summary>
    Public Shared Function Copy(source As ParameterDefinitionMethodDefinitionFullDTO, target As ParameterDefinitionMethodDefinitionFullDTO, ParamArray counter() As Integer) As ParameterDefinitionMethodDefinitionFullDTO
        counter = HandleCounter(counter)
        ' Because this check comes first, a stop from ShouldBreak leaves even a valid target
        ' untouched and returns Nothing.
        If ShouldBreak(counter) Then : Return Nothing : End If
        If source Is Nothing OrElse target Is Nothing Then : Return Nothing : End If


        target.PR = source.PR
        target.Version = source.Version
        target.Sequence = source.Sequence
        target.Position = source.Position
        target.NrMeasure = source.NrMeasure
        target.Unit = source.Unit
        target.Format = source.Format
        target.Delay = source.Delay
        target.DelayUnit = source.DelayUnit
        target.AllowAdd = source.AllowAdd
        target.IsPP = source.IsPP
        target.FrequencyType = source.FrequencyType
        target.FrequencyValue = source.FrequencyValue
        target.FrequencyUnit = source.FrequencyUnit
        target.InvertFrequency = source.InvertFrequency
        target.LastScheduled = source.LastScheduled
        target.LastCount = source.LastCount
        target.LastValue = source.LastValue
        target.InheritAttributes = source.InheritAttributes
        target.MT = source.MT
        target.MT_Version = source.MT_Version
        target.MTNrMeasure = source.MTNrMeasure
        target.IgnoreOther = source.IgnoreOther
        target.Accuracy = source.Accuracy
        target.Description = source.Description
        target.ShortDescription = source.ShortDescription
        target.UseCurrentVersion = source.UseCurrentVersion
        ' Attributes is assigned last. An exception thrown by any earlier setter would leave the
        ' target partly overwritten, because the assignments are not undone.
        target.Attributes = source.Attributes
        Return target
    End Function
    ''' <summary>
    ''' Clones the header form of a worksheet-type-to-info-profile link by assigning twenty-one
    ''' properties. The list includes IsProtected, IsHidden, ImageLink and DisplayTitle. The
    ''' plate-type header further down uses the same list, with PT in place of WT.
    ''' </summary>
    Public Shared Function Copy(source As WorksheetTypeInfoProfileHeaderDTO) As WorksheetTypeInfoProfileHeaderDTO
        ' A null source returns Nothing before any allocation.
        If source Is Nothing Then : Return Nothing : End If
        Dim clone As New WorksheetTypeInfoProfileHeaderDTO()
        clone.WT = source.WT
        clone.Version = source.Version
        clone.IP = source.IP
        clone.IP_Version = source.IP_Version
        clone.Sequence = source.Sequence
        clone.Position = source.Position
        clone.IsProtected = source.IsProtected
        clone.IsHidden = source.IsHidden
        clone.FrequencyType = source.FrequencyType
        clone.FrequencyValue = source.FrequencyValue
        clone.FrequencyUnit = source.FrequencyUnit
        clone.InvertFrequency = source.InvertFrequency
        clone.LastScheduled = source.LastScheduled
        clone.LastCount = source.LastCount
        clone.LastValue = source.LastValue
        clone.InheritAttributes = source.InheritAttributes
        clone.Description = source.Description
        clone.ShortDescription = source.ShortDescription
        clone.UseCurrentVersion = source.UseCurrentVersion
        ' ImageLink and DisplayTitle come after the shared frequency and description fields, and
        ' they are copied in both the header and Full forms of this link.
        clone.ImageLink = source.ImageLink
        clone.DisplayTitle = source.DisplayTitle
        Return clone
    End Function

    ''' <summary>
    ''' Writes the twenty-one worksheet header properties into an existing target, after the counter
    ''' step and the stop and null checks.
    ''' </summary>
    Public Shared Function Copy(source As WorksheetTypeInfoProfileHeaderDTO, target As WorksheetTypeInfoProfileHeaderDTO, ParamArray counter() As Integer) As WorksheetTypeInfoProfileHeaderDTO
        counter = HandleCounter(counter)
        ' ShouldBreak is consulted with the array HandleCounter returned on the previous line.
        If ShouldBreak(counter) Then : Return Nothing : End If
        If source Is Nothing OrElse target Is Nothing Then : Return Nothing : End If


        target.WT = source.WT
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

        ' The same target reference goes back to the caller, so the result can be used in place of
        ' the argument.
        Return target
    End Function
    ''' <summary>
    ''' Clones the Full worksheet link. It assigns the twenty-one header properties and then
    ''' Attributes, Translations and LocalizableProperties, for twenty-four in all.
    ''' </summary>
    Public Shared Function Copy(source As WorksheetTypeInfoProfileFullDTO) As WorksheetTypeInfoProfileFullDTO
        ' A null source gives Nothing.
        If source Is Nothing Then : Return Nothing : End If
        Dim clone As New WorksheetTypeInfoProfileFullDTO()
        clone.WT = source.WT
        clone.Version = source.Version
        clone.IP = source.IP
        clone.IP_Version = source.IP_Version
        clone.Sequence = source.Sequence
        clone.Position = source.Position
        clone.IsProtected = source.IsProtected
        clone.IsHidden = source.IsHidden
        clone.FrequencyType = source.FrequencyType
        clone.FrequencyValue = source.FrequencyValue
        clone.FrequencyUnit = source.FrequencyUnit
        clone.InvertFrequency = source.InvertFrequency
        clone.LastScheduled = source.LastScheduled
        clone.LastCount = source.LastCount
        clone.LastValue = source.LastValue
        clone.InheritAttributes = source.InheritAttributes
        clone.Description = source.Description
        clone.ShortDescription = source.ShortDescription
        clone.UseCurrentVersion = source.UseCurrentVersion
        clone.ImageLink = source.ImageLink
        clone.DisplayTitle = source.DisplayTitle
        clone.Attributes = source.Attributes
        ' Translations and LocalizableProperties are assigned directly, in the same way as
        ' Attributes above. The clone receives the source's values for them without a nested Copy.
        clone.Translations = source.Translations
        clone.LocalizableProperties = source.LocalizableProperties
        Return clone
    End Function

    ''' <summary>
    ''' In-place form of the Full worksheet copy. It assigns the same twenty-four properties and
    ''' returns the target.
    ''' </summary>
    Public Shared Function Copy(source As WorksheetTypeInfoProfileFullDTO, target As WorksheetTypeInfoProfileFullDTO, ParamArray counter() As Integer) As WorksheetTypeInfoProfileFullDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then : Return Nothing : End If
        ' Either argument being Nothing ends the call with Nothing and leaves the target
        ' unmodified.
        If source Is Nothing OrElse target Is Nothing Then : Return Nothing : End If


        target.WT = source.WT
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
        target.Attributes = source.Attributes
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties
        ' Returns the updated target instance.
        Return target
    End Function
    ''' <summary>
    ''' Clones a user-profile functional-access-right entry from its six properties: UserProfile,
    ''' Version, Application, Feature, Topic and FunctionalAccess.
    ''' </summary>
    Public Shared Function Copy(source As UserProfileFunctionalAccessRightDTO) As UserProfileFunctionalAccessRightDTO
        ' A null source returns Nothing.
        If source Is Nothing Then : Return Nothing : End If
        Dim clone As New UserProfileFunctionalAccessRightDTO()
        clone.UserProfile = source.UserProfile
        clone.Version = source.Version
        clone.Application = source.Application
        clone.Feature = source.Feature
        clone.Topic = source.Topic
        ' FunctionalAccess is the last of the six assignments. The clone has no property beyond
        ' those copied from the source, apart from any defaults the type's constructor sets.
        clone.FunctionalAccess = source.FunctionalAccess
        Return clone
    End Function

    ''' <summary>
    ''' Overwrites the six access-right properties on an existing target and returns it. This
    ''' overload has the same counter, stop and null order as its siblings.
    ''' </summary>
    Public Shared Function Copy(source As UserProfileFunctionalAccessRightDTO, target As UserProfileFunctionalAccessRightDTO, ParamArray counter() As Integer) As UserProfileFunctionalAccessRightDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then : Return Nothing : End If
        ' A missing source or target returns Nothing before any write happens.
        If source Is Nothing OrElse target Is Nothing Then : Return Nothing : End If


        target.UserProfile = source.UserProfile
        target.Version = source.Version
        target.Application = source.Application
        target.Feature = source.Feature
        target.Topic = source.Topic
        target.FunctionalAccess = source.FunctionalAccess

        ' Returns the same target object the caller passed in.
        Return target
    End Function
    ''' <summary>
    ''' Clones a scheduler-template-to-info-profile header from five properties: SCHT, Version, IP,
    ''' IP_Version and Sequence. Unlike the worksheet and plate headers, it carries no Position,
    ''' frequency or description fields.
    ''' </summary>
    Public Shared Function Copy(source As SchedulerTemplateInfoProfileHeaderDTO) As SchedulerTemplateInfoProfileHeaderDTO
        ' A null source yields Nothing.
        If source Is Nothing Then : Return Nothing : End If
        Dim clone As New SchedulerTemplateInfoProfileHeaderDTO()
        clone.SCHT = source.SCHT
        clone.Version = source.Version
        clone.IP = source.IP
        clone.IP_Version = source.IP_Version
        clone.Sequence = source.Sequence
        Return clone
    End Function

    ''' <summary>
    ''' Writes the five scheduler header properties into the target, after the counter, stop and
    ''' null steps.
    ''' </summary>
    Public Shared Function Copy(source As SchedulerTemplateInfoProfileHeaderDTO, target As SchedulerTemplateInfoProfileHeaderDTO, ParamArray counter() As Integer) As SchedulerTemplateInfoProfileHeaderDTO
        counter = HandleCounter(counter)
        ' The stop test precedes the null test, so a stop returns Nothing even when both arguments
        ' are present.
        If ShouldBreak(counter) Then : Return Nothing : End If
        If source Is Nothing OrElse target Is Nothing Then : Return Nothing : End If


        target.SCHT = source.SCHT
        target.Version = source.Version
        target.IP = source.IP
        target.IP_Version = source.IP_Version
        target.Sequence = source.Sequence

        ' The target comes back with its five properties replaced.
        Return target
    End Function
    ''' <summary>
    ''' Clones the header of a request-template-to-child-request-template link by assigning twenty
    ''' properties. These include RT_Child, RT_Child_Version, NrPlannedRq, Delay and DelayUnit, but
    ''' not the IsProtected, IsHidden or ImageLink fields the profile links have.
    ''' </summary>
    Public Shared Function Copy(source As RequestTemplateRequestTemplateHeaderDTO) As RequestTemplateRequestTemplateHeaderDTO
        ' Returns Nothing for a null source.
        If source Is Nothing Then : Return Nothing : End If
        Dim clone As New RequestTemplateRequestTemplateHeaderDTO()
        clone.RT = source.RT
        clone.Version = source.Version
        clone.RT_Child = source.RT_Child
        clone.RT_Child_Version = source.RT_Child_Version
        clone.Sequence = source.Sequence
        clone.Position = source.Position
        ' NrPlannedRq is assigned like the other scalar fields; its value is not checked or
        ' adjusted during the copy.
        clone.NrPlannedRq = source.NrPlannedRq
        clone.Delay = source.Delay
        clone.DelayUnit = source.DelayUnit
        clone.FrequencyType = source.FrequencyType
        clone.FrequencyValue = source.FrequencyValue
        clone.FrequencyUnit = source.FrequencyUnit
        clone.InvertFrequency = source.InvertFrequency
        clone.LastScheduled = source.LastScheduled
        clone.LastCount = source.LastCount
        clone.LastValue = source.LastValue
        clone.InheritAttributes = source.InheritAttributes
        clone.Description = source.Description
        clone.ShortDescription = source.ShortDescription
        clone.UseCurrentVersion = source.UseCurrentVersion
        Return clone
    End Function

    ''' <summary>
    ''' In-place copy of the twenty request-template header properties. It returns the target, or
    ''' Nothing after a stop or a null argument.
    ''' </summary>
    Public Shared Function Copy(source As RequestTemplateRequestTemplateHeaderDTO, target As RequestTemplateRequestTemplateHeaderDTO, ParamArray counter() As Integer) As RequestTemplateRequestTemplateHeaderDTO
        ' The counter array given to ShouldBreak is the one HandleCounter returned.
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then : Return Nothing : End If
        ' If the source or target is Nothing, the method leaves immediately and changes nothing.
        If source Is Nothing OrElse target Is Nothing Then : Return Nothing : End If


        target.RT = source.RT
        target.Version = source.Version
        target.RT_Child = source.RT_Child
        target.RT_Child_Version = source.RT_Child_Version
        target.Sequence = source.Sequence
        target.Position = source.Position
        target.NrPlannedRq = source.NrPlannedRq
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
        Return target
    End Function
    ''' <summary>
    ''' Clones the Full request-template link. It assigns the twenty header properties in the same
    ''' order and then Attributes, for twenty-one in all.
    ''' </summary>
    Public Shared Function Copy(source As RequestTemplateRequestTemplateFullDTO) As RequestTemplateRequestTemplateFullDTO
        ' A null source gives Nothing.
        If source Is Nothing Then : Return Nothing : End If
        Dim clone As New RequestTemplateRequestTemplateFullDTO()
        clone.RT = source.RT
        clone.Version = source.Version
        clone.RT_Child = source.RT_Child
        clone.RT_Child_Version = source.RT_Child_Version
        clone.Sequence = source.Sequence
        clone.Position = source.Position
        clone.NrPlannedRq = source.NrPlannedRq
        clone.Delay = source.Delay
        clone.DelayUnit = source.DelayUnit
        clone.FrequencyType = source.FrequencyType
        clone.FrequencyValue = source.FrequencyValue
        clone.FrequencyUnit = source.FrequencyUnit
        clone.InvertFrequency = source.InvertFrequency
        clone.LastScheduled = source.LastScheduled
        clone.LastCount = source.LastCount
        clone.LastValue = source.LastValue
        clone.InheritAttributes = source.InheritAttributes
        clone.Description = source.Description
        clone.ShortDescription = source.ShortDescription
        clone.UseCurrentVersion = source.UseCurrentVersion
        ' Attributes is the only extra property in the Full request-template form, and it is
        ' assigned directly, as in the other Full overloads.
        clone.Attributes = source.Attributes
        Return clone
    End Function

    ''' <summary>
    ''' Overwrites the target with the twenty-one Full request-template properties and returns it.
    ''' </summary>
    Public Shared Function Copy(source As RequestTemplateRequestTemplateFullDTO, target As RequestTemplateRequestTemplateFullDTO, ParamArray counter() As Integer) As RequestTemplateRequestTemplateFullDTO
        counter = HandleCounter(counter)
        ' A stop signalled here leaves the target exactly as the caller passed it.
        If ShouldBreak(counter) Then : Return Nothing : End If
        If source Is Nothing OrElse target Is Nothing Then : Return Nothing : End If


        target.RT = source.RT
        target.Version = source.Version
        target.RT_Child = source.RT_Child
        target.RT_Child_Version = source.RT_Child_Version
        target.Sequence = source.Sequence
        target.Position = source.Position
        target.NrPlannedRq = source.NrPlannedRq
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
        target.Attributes = source.Attributes
        ' Returns the target after Attributes, the last property, has been written.
        Return target
    End Function
    ''' <summary>
    ''' Clones a formulation favorite from its thirteen properties. These run from ID, MaterialID
    ''' and ItemID through Min, Max, AlwaysSelectedMaterial and LogHistory.
    ''' </summary>
    Public Shared Function Copy(source As FormulationFavoriteDTO) As FormulationFavoriteDTO
        ' Nothing in returns Nothing out.
        If source Is Nothing Then : Return Nothing : End If
        Dim clone As New FormulationFavoriteDTO()
        clone.ID = source.ID
        clone.MaterialID = source.MaterialID
        clone.ItemID = source.ItemID
        clone.Type = source.Type
        clone.Title = source.Title
        clone.FieldTitle = source.FieldTitle
        clone.Format = source.Format
        clone.Key = source.Key
        clone.AsGauger = source.AsGauger
        ' Min and Max are copied independently. No check ties one to the other, so the clone keeps
        ' whatever pair the source held.
        clone.Min = source.Min
        clone.Max = source.Max
        clone.AlwaysSelectedMaterial = source.AlwaysSelectedMaterial
        ' LogHistory is assigned directly, as in the MaterialDTO copy, with no nested Copy call.
        clone.LogHistory = source.LogHistory
        Return clone
    End Function

    ''' <summary>
    ''' In-place copy of the thirteen favorite properties, using the same counter, stop and null
    ''' sequence as the other three-argument overloads.
    ''' </summary>
    Public Shared Function Copy(source As FormulationFavoriteDTO, target As FormulationFavoriteDTO, ParamArray counter() As Integer) As FormulationFavoriteDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then : Return Nothing : End If
        ' A null source or target returns Nothing before any assignment.
        If source Is Nothing OrElse target Is Nothing Then : Return Nothing : End If


        target.ID = source.ID
        target.MaterialID = source.MaterialID
        target.ItemID = source.ItemID
        target.Type = source.Type
        target.Title = source.Title
        target.FieldTitle = source.FieldTitle
        target.Format = source.Format
        target.Key = source.Key
        target.AsGauger = source.AsGauger
        target.Min = source.Min
        target.Max = source.Max
        target.AlwaysSelectedMaterial = source.AlwaysSelectedMaterial
        target.LogHistory = source.LogHistory
        ' Returns the caller's target with all thirteen properties replaced.
        Return target
    End Function
    ''' <summary>
    ''' Clones the header of a plate-type-to-info-profile link. It assigns the same twenty-one
    ''' properties as the worksheet header, with PT in place of WT, so the two lists stay parallel.
    ''' </summary>
    Public Shared Function Copy(source As PlateTypeInfoProfileHeaderDTO) As PlateTypeInfoProfileHeaderDTO
        ' A null source returns Nothing.
        If source Is Nothing Then : Return Nothing : End If
        Dim clone As New PlateTypeInfoProfileHeaderDTO()
        clone.PT = source.PT
        clone.Version = source.Version
        clone.IP = source.IP
        clone.IP_Version = source.IP_Version
        clone.Sequence = source.Sequence
        clone.Position = source.Position
        clone.IsProtected = source.IsProtected
        clone.IsHidden = source.IsHidden
        clone.FrequencyType = source.FrequencyType
        clone.FrequencyValue = source.FrequencyValue
        clone.FrequencyUnit = source.FrequencyUnit
        clone.InvertFrequency = source.InvertFrequency
        clone.LastScheduled = source.LastScheduled
        clone.LastCount = source.LastCount
        clone.LastValue = source.LastValue
        clone.InheritAttributes = source.InheritAttributes
        clone.Description = source.Description
        clone.ShortDescription = source.ShortDescription
        clone.UseCurrentVersion = source.UseCurrentVersion
        clone.ImageLink = source.ImageLink
        clone.DisplayTitle = source.DisplayTitle
        Return clone
    End Function

    ''' <summary>
    ''' Writes the twenty-one plate header properties into the target and returns it.
    ''' </summary>
    Public Shared Function Copy(source As PlateTypeInfoProfileHeaderDTO, target As PlateTypeInfoProfileHeaderDTO, ParamArray counter() As Integer) As PlateTypeInfoProfileHeaderDTO
        counter = HandleCounter(counter)
        ' The stop check runs on the counter array that HandleCounter returned just before it.
        If ShouldBreak(counter) Then : Return Nothing : End If
        If source Is Nothing OrElse target Is Nothing Then : Return Nothing : End If


        target.PT = source.PT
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

        ' The same target reference goes back to the caller.
        Return target
    End Function
    ''' <summary>
    ''' Clones the Full plate link. It assigns the twenty-one header properties and then Attributes,
    ''' Translations and LocalizableProperties, the same twenty-four as the Full worksheet link.
    ''' </summary>
    Public Shared Function Copy(source As PlateTypeInfoProfileFullDTO) As PlateTypeInfoProfileFullDTO
        ' Nothing is returned for a null source.
        If source Is Nothing Then : Return Nothing : End If
        Dim clone As New PlateTypeInfoProfileFullDTO()
        clone.PT = source.PT
        clone.Version = source.Version
        clone.IP = source.IP
        clone.IP_Version = source.IP_Version
        clone.Sequence = source.Sequence
        clone.Position = source.Position
        clone.IsProtected = source.IsProtected
        clone.IsHidden = source.IsHidden
        clone.FrequencyType = source.FrequencyType
        clone.FrequencyValue = source.FrequencyValue
        clone.FrequencyUnit = source.FrequencyUnit
        clone.InvertFrequency = source.InvertFrequency
        clone.LastScheduled = source.LastScheduled
        clone.LastCount = source.LastCount
        clone.LastValue = source.LastValue
        clone.InheritAttributes = source.InheritAttributes
        clone.Description = source.Description
        clone.ShortDescription = source.ShortDescription
        clone.UseCurrentVersion = source.UseCurrentVersion
        clone.ImageLink = source.ImageLink
        clone.DisplayTitle = source.DisplayTitle
        clone.Attributes = source.Attributes
        ' Translations and LocalizableProperties are assigned as they stand, with no Copy call, as
        ' in the Full worksheet overload.
        clone.Translations = source.Translations
        clone.LocalizableProperties = source.LocalizableProperties
        Return clone
    End Function

    ''' <summary>
    ''' In-place copy of the twenty-four Full plate properties, returning the target.
    ''' </summary>
    Public Shared Function Copy(source As PlateTypeInfoProfileFullDTO, target As PlateTypeInfoProfileFullDTO, ParamArray counter() As Integer) As PlateTypeInfoProfileFullDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then : Return Nothing : End If
        ' A missing source or target gives Nothing, and the target is left untouched.
        If source Is Nothing OrElse target Is Nothing Then : Return Nothing : End If


        target.PT = source.PT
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
        target.Attributes = source.Attributes
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties
        ' Returns the target after its last three properties have been written.
        Return target
    End Function
    ''' <summary>
    ''' Clones a Full scheduler-template-to-event-template link from six properties. They are SCHT,
    ''' Version, ET, ET_Version, Description and ShortDescription, exactly the same list as the
    ''' non-Full form below, with no Attributes added.
    ''' </summary>
    Public Shared Function Copy(source As SchedulerTemplateEventTemplateFullDTO) As SchedulerTemplateEventTemplateFullDTO
        ' A null source returns Nothing.
        If source Is Nothing Then : Return Nothing : End If
        Dim clone As New SchedulerTemplateEventTemplateFullDTO()
        clone.SCHT = source.SCHT
        clone.Version = source.Version
        clone.ET = source.ET
        clone.ET_Version = source.ET_Version
        clone.Description = source.Description
        clone.ShortDescription = source.ShortDescription
        Return clone
    End Function

    ''' <summary>
    ''' Overwrites the six Full event-link properties on the target and returns it.
    ''' </summary>
    Public Shared Function Copy(source As SchedulerTemplateEventTemplateFullDTO, target As SchedulerTemplateEventTemplateFullDTO, ParamArray counter() As Integer) As SchedulerTemplateEventTemplateFullDTO
        counter = HandleCounter(counter)
        ' A stop from ShouldBreak returns Nothing before the null check runs.
        If ShouldBreak(counter) Then : Return Nothing : End If
        If source Is Nothing OrElse target Is Nothing Then : Return Nothing : End If


        target.SCHT = source.SCHT
        target.Version = source.Version
        target.ET = source.ET
        target.ET_Version = source.ET_Version
        target.Description = source.Description
        target.ShortDescription = source.ShortDescription

        ' The target is returned with its six properties replaced.
        Return target
    End Function
    ''' <summary>
    ''' Clones the plain scheduler-template-to-event-template DTO from the same six properties the
    ''' Full form copies.
    ''' </summary>
    Public Shared Function Copy(source As SchedulerTemplateEventTemplateDTO) As SchedulerTemplateEventTemplateDTO
        ' A null source gives Nothing.
        If source Is Nothing Then : Return Nothing : End If
        Dim clone As New SchedulerTemplateEventTemplateDTO()
        clone.SCHT = source.SCHT
        clone.Version = source.Version
        clone.ET = source.ET
        clone.ET_Version = source.ET_Version
        clone.Description = source.Description
        clone.ShortDescription = source.ShortDescription
        Return clone
    End Function

    ''' <summary>
    ''' In-place copy of the six event-link properties. It keeps the same order as its siblings:
    ''' counter through HandleCounter, then the stop check, then the null check.
    ''' </summary>
    Public Shared Function Copy(source As SchedulerTemplateEventTemplateDTO, target As SchedulerTemplateEventTemplateDTO, ParamArray counter() As Integer) As SchedulerTemplateEventTemplateDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then : Return Nothing : End If
        ' Either argument being Nothing ends the call with Nothing and writes no property.
        If source Is Nothing OrElse target Is Nothing Then : Return Nothing : End If


        target.SCHT = source.SCHT
        target.Version = source.Version
        target.ET = source.ET
        target.ET_Version = source.ET_Version
        target.Description = source.Description
        target.ShortDescription = source.ShortDescription

        ' Returns the caller's own target, now holding the source's six values.
        Return target
    End Function

End Class
