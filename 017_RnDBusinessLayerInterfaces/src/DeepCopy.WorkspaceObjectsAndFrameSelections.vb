' Adds to the partial DeepCopy class a pair of Shared Copy overloads for each of four DTO types.
' The one-argument form returns Nothing for Nothing; otherwise it creates a fresh instance and
' assigns each listed property from the source. The two-argument form writes into a
' caller-supplied target and returns it. First, though, it passes the counter through
' HandleCounter and ShouldBreak, so a copy can be stopped before any property changes. Properties
' are assigned directly and never through another Copy overload.
Imports RnD.BusinessLayer.Interfaces.Model

Partial Public Class DeepCopy

#Region "WorkspaceObjectDTO"

    ''' <summary>
    ''' Returns a new WorkspaceObjectDTO with the listed properties taken from source; properties
    ''' not listed keep the values New gives them.
    ''' </summary>
    Public Shared Function Copy(source As WorkspaceObjectDTO) As WorkspaceObjectDTO
        ' A Nothing source yields Nothing instead of an empty DTO, so callers can pass optional
        ' sources straight through.
        If source Is Nothing Then Return Nothing

        Dim target As New WorkspaceObjectDTO
        target.ID = source.ID
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.CreatedBy = source.CreatedBy
        target.EntityObjectType = source.EntityObjectType
        target.Sequence = source.Sequence
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ObjectType = source.ObjectType
        target.RequestClass = source.RequestClass
        target.ConfigurableType = source.ConfigurableType
        target.StatusDescription = source.StatusDescription
        target.StatusColor = source.StatusColor
        target.Active = source.Active
        target.AllowModify = source.AllowModify

        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.Version = source.Version

        ' PrimaryKeys is assigned as is, not through another Copy overload, so the target holds
        ' whatever the source property returns.
        target.PrimaryKeys = source.PrimaryKeys

        target.ContextKey1 = source.ContextKey1
        target.ContextKey2 = source.ContextKey2
        target.ContextKey3 = source.ContextKey3
        target.ContextKey4 = source.ContextKey4
        target.ContextKey5 = source.ContextKey5
        target.ContextDescription = source.ContextDescription

        target.ContextKey1Description = source.ContextKey1Description
        target.ContextKey2Description = source.ContextKey2Description
        target.ContextKey3Description = source.ContextKey3Description
        target.ContextKey4Description = source.ContextKey4Description
        target.ContextKey5Description = source.ContextKey5Description

        target.CanBeOpened = source.CanBeOpened

        Return target
    End Function

    ''' <summary>
    ''' counter is a ParamArray, so callers may omit it and VB passes an empty array;
    ''' HandleCounter's result replaces it before ShouldBreak is asked whether to stop.
    ''' </summary>
    Public Shared Function Copy(source As WorkspaceObjectDTO, target As WorkspaceObjectDTO, ParamArray counter() As Integer) As WorkspaceObjectDTO
        counter = HandleCounter(counter)
        ' When ShouldBreak returns True the method returns Nothing and leaves target untouched, so
        ' callers check the result rather than reuse target.
        If ShouldBreak(counter) Then Return Nothing
        ' A Nothing target returns Nothing rather than a new object; for example Copy(src,
        ' Nothing) yields Nothing, so the one-argument overload is the one that allocates.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        ' Same property list and order as the one-argument overload; a property added to one has
        ' to be added to the other to keep the two in step.
        target.ID = source.ID
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.CreatedBy = source.CreatedBy
        target.EntityObjectType = source.EntityObjectType
        target.Sequence = source.Sequence
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ObjectType = source.ObjectType
        target.RequestClass = source.RequestClass
        target.ConfigurableType = source.ConfigurableType
        target.StatusDescription = source.StatusDescription
        target.StatusColor = source.StatusColor
        target.Active = source.Active
        target.AllowModify = source.AllowModify

        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.Version = source.Version

        target.PrimaryKeys = source.PrimaryKeys

        target.ContextKey1 = source.ContextKey1
        target.ContextKey2 = source.ContextKey2
        target.ContextKey3 = source.ContextKey3
        target.ContextKey4 = source.ContextKey4
        target.ContextKey5 = source.ContextKey5
        target.ContextDescription = source.ContextDescription

        target.ContextKey1Description = source.ContextKey1Description
        target.ContextKey2Description = source.ContextKey2Description
        target.ContextKey3Description = source.ContextKey3Description
        target.ContextKey4Description = source.ContextKey4Description
        target.ContextKey5Description = source.ContextKey5Description

        target.CanBeOpened = source.CanBeOpened

        ' Returns the same target instance the caller passed, so the caller's reference already
        ' sees every change.
        Return target
    End Function

#End Region

#Region "FrameSelectionDTO"

    ''' <summary>
    ''' Copies the three FrameSelectionDTO properties into a fresh instance; FrameContexts is
    ''' assigned directly, with no nested Copy call.
    ''' </summary>
    Public Shared Function Copy(source As FrameSelectionDTO) As FrameSelectionDTO
        If source Is Nothing Then Return Nothing

        Dim target As New FrameSelectionDTO
        target.FrameContexts = source.FrameContexts
        target.SpecificationType = source.SpecificationType
        target.SpLifeCycle = source.SpLifeCycle

        Return target
    End Function

    ''' <summary>
    ''' Follows the same counter, break and null checks as the WorkspaceObjectDTO overload before
    ''' assigning the same three properties.
    ''' </summary>
    Public Shared Function Copy(source As FrameSelectionDTO, target As FrameSelectionDTO, ParamArray counter() As Integer) As FrameSelectionDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        ' Either argument being Nothing returns Nothing, so a Nothing result can mean a stop from
        ' ShouldBreak or a missing object.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        target.FrameContexts = source.FrameContexts
        target.SpecificationType = source.SpecificationType
        target.SpLifeCycle = source.SpLifeCycle

        Return target
    End Function

#End Region

#Region "WorkflowTemplateInfoProfileHeaderDTO"

    ''' <summary>
    ''' Copies twenty-one header properties, from WF_TP and IP with their versions through the
    ''' frequency, Last and display fields, into a new instance.
    ''' </summary>
    Public Shared Function Copy(source As WorkflowTemplateInfoProfileHeaderDTO) As WorkflowTemplateInfoProfileHeaderDTO
        If source Is Nothing Then Return Nothing

        Dim target As New WorkflowTemplateInfoProfileHeaderDTO
        target.WF_TP = source.WF_TP
        target.Version = source.Version
        target.IP = source.IP
        target.IP_Version = source.IP_Version
        target.Sequence = source.Sequence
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
        target.StepStatus = source.StepStatus

        Return target
    End Function

    ''' <summary>
    ''' Writes the same twenty-one properties into target after the counter, ShouldBreak and null
    ''' checks, and returns target.
    ''' </summary>
    Public Shared Function Copy(source As WorkflowTemplateInfoProfileHeaderDTO, target As WorkflowTemplateInfoProfileHeaderDTO, ParamArray counter() As Integer) As WorkflowTemplateInfoProfileHeaderDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        target.WF_TP = source.WF_TP
        target.Version = source.Version
        target.IP = source.IP
        target.IP_Version = source.IP_Version
        target.Sequence = source.Sequence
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
        target.StepStatus = source.StepStatus

        Return target
    End Function

#End Region

#Region "WorkflowTemplateInfoProfileFullDTO"

    ''' <summary>
    ''' Copies the twenty-one properties listed for WorkflowTemplateInfoProfileHeaderDTO, then
    ''' Attributes, Translations and LocalizableProperties, twenty-four in all.
    ''' </summary>
    Public Shared Function Copy(source As WorkflowTemplateInfoProfileFullDTO) As WorkflowTemplateInfoProfileFullDTO
        If source Is Nothing Then Return Nothing

        Dim target As New WorkflowTemplateInfoProfileFullDTO
        target.WF_TP = source.WF_TP
        target.Version = source.Version
        target.IP = source.IP
        target.IP_Version = source.IP_Version
        target.Sequence = source.Sequence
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
        target.StepStatus = source.StepStatus
        target.Attributes = source.Attributes
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties

        Return target
    End Function

    ''' <summary>
    ''' Existing-target form for the full DTO: the same checks as the other overloads, then the same
    ''' twenty-four assignments in the same order as the one-argument form.
    ''' </summary>
    Public Shared Function Copy(source As WorkflowTemplateInfoProfileFullDTO, target As WorkflowTemplateInfoProfileFullDTO, ParamArray counter() As Integer) As WorkflowTemplateInfoProfileFullDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        target.WF_TP = source.WF_TP
        target.Version = source.Version
        target.IP = source.IP
        target.IP_Version = source.IP_Version
        target.Sequence = source.Sequence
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
        target.StepStatus = source.StepStatus
        ' Attributes, Translations and LocalizableProperties are the only properties here not
        ' present in the header DTO's Copy overloads.
        target.Attributes = source.Attributes
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties

        Return target
    End Function

#End Region


End Class
