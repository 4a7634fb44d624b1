' Provides paired Copy overloads for a set of model DTOs: frame and request-template profiles,
' component groups and functions, regulations, units, and component-list, explode and
' reconstitution contexts and results. For each type, the one-argument form builds a new instance
' with an object initializer and returns Nothing for a Nothing source. The two-argument form
' writes the source's members onto an existing target and returns that same target. Before
' writing, each two-argument form passes the optional counter through HandleCounter and then asks
' ShouldBreak, returning Nothing with nothing written when a break is reported. Option Strict Off
' leaves implicit narrowing conversions and late binding allowed throughout the file.
Option Strict Off

Partial Public Class DeepCopy



        ''' <summary>
        ''' Overwrites the listed members of an existing RequestTemplateInfoProfileFullDTO from
        ''' source and returns the same target instance, so the caller's own reference already holds
        ''' the result. Members not assigned below keep whatever value target already had. Returns
        ''' Nothing, leaving target untouched, when ShouldBreak reports a break or when source or
        ''' target is Nothing; the caller cannot tell those cases apart from the return value alone.
        ''' </summary>
        Public Shared Function Copy(ByVal source As RequestTemplateInfoProfileFullDTO, ByVal target As RequestTemplateInfoProfileFullDTO, ParamArray counter() As Integer) As RequestTemplateInfoProfileFullDTO
            ' ParamArray gives an empty array when the caller passes no counter, as in Copy(a, b),
            ' and a one-element array for Copy(a, b, 3). Whatever HandleCounter returns replaces
            ' that array before ShouldBreak sees it.
            counter = HandleCounter(counter)
            ' The break check comes before the null check, so HandleCounter and ShouldBreak are
            ' consulted even when source or target is Nothing. A break stops the method before any
            ' member of target is written.
            If (ShouldBreak(counter)) Then
                Return Nothing
            End If

            ' OrElse short-circuits, so target is not examined once source is known to be Nothing.
            ' Either one being Nothing yields Nothing instead of a null-reference failure in the
            ' assignments below.
            If source Is Nothing OrElse target Is Nothing Then Return Nothing
            ' RT takes the place of the FR, FrameValue and FrameContext members assigned by the
            ' frame overloads. The other 23 members follow the same names and order as the full
            ' frame copy, giving 24 assignments in all.
            target.RT = source.RT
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
            ' Attributes, Translations and LocalizableProperties are assigned as they stand, not
            ' passed through Copy. If they are reference types, target then shares the same
            ' objects as source, and a change made through one is visible through the other.
            target.Attributes = source.Attributes
            target.Translations = source.Translations
            target.LocalizableProperties = source.LocalizableProperties
            ' Returning target instead of a new object lets a caller chain the call or test for
            ' Nothing to learn whether any member was written.
            Return target
        End Function

        ''' <summary>
        ''' Builds a fresh FrameInfoProfileFullDTO from source, so unlike the two-argument overload
        ''' it never touches an existing object and has no counter or break check. Its 26
        ''' assignments mirror the two-argument overload that follows. A member added to the DTO
        ''' must be added to both overloads, or the two forms will produce different results.
        ''' </summary>
        Public Shared Function Copy(ByVal source As Belmebex.Model.FrameInfoProfileFullDTO) As Belmebex.Model.FrameInfoProfileFullDTO
            If source Is Nothing Then Return Nothing
            ' The initializer runs after the parameterless constructor. Any defaults that
            ' constructor sets for these 26 members are replaced by the source values, while
            ' members not listed keep the constructor's defaults.
            Dim target As New Belmebex.Model.FrameInfoProfileFullDTO With
            {
                .FR = source.FR,
                .Version = source.Version,
                .FrameValue = source.FrameValue,
                .FrameContext = source.FrameContext,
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
            Return target
        End Function

        ''' <summary>
        ''' Follows the same sequence as the request-template overload: counter handling, break
        ''' check, null check, then 26 member assignments onto the caller's target, which is
        ''' returned. Members of target outside this list are left as they were, so copying into a
        ''' reused target can leave old values beside new ones.
        ''' </summary>
        Public Shared Function Copy(ByVal source As Belmebex.Model.FrameInfoProfileFullDTO, ByVal target As Belmebex.Model.FrameInfoProfileFullDTO, ParamArray counter() As Integer) As Belmebex.Model.FrameInfoProfileFullDTO
            counter = HandleCounter(counter)
            If (ShouldBreak(counter)) Then
                Return Nothing
            End If

            ' A Nothing target returns Nothing here rather than having a new instance created for
            ' it; the one-argument overload is the form that allocates.
            If source Is Nothing OrElse target Is Nothing Then Return Nothing
            target.FR = source.FR
            target.Version = source.Version
            target.FrameValue = source.FrameValue
            target.FrameContext = source.FrameContext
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
            ' As in the one-argument form, these three members are assigned directly instead of
            ' being passed through another Copy call.
            target.Attributes = source.Attributes
            target.Translations = source.Translations
            target.LocalizableProperties = source.LocalizableProperties
            Return target
        End Function

        ''' <summary>
        ''' The header copy assigns the same 23 leading members as the full frame copy but stops
        ''' after DisplayTitle. Attributes, Translations and LocalizableProperties are not assigned,
        ''' so they keep the constructor's defaults. A Nothing source gives Nothing.
        ''' </summary>
        Public Shared Function Copy(ByVal source As Belmebex.Model.FrameInfoProfileHeaderDTO) As Belmebex.Model.FrameInfoProfileHeaderDTO
            If source Is Nothing Then Return Nothing
            Dim target As New Belmebex.Model.FrameInfoProfileHeaderDTO With
            {
                .FR = source.FR,
                .Version = source.Version,
                .FrameValue = source.FrameValue,
                .FrameContext = source.FrameContext,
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
            Return target
        End Function

        ''' <summary>
        ''' Writes the 23 header members onto target after the counter, break and null checks.
        ''' Attributes, Translations and LocalizableProperties are not assigned here either, so
        ''' whatever target held for them stays in place.
        ''' </summary>
        Public Shared Function Copy(ByVal source As Belmebex.Model.FrameInfoProfileHeaderDTO, ByVal target As Belmebex.Model.FrameInfoProfileHeaderDTO, ParamArray counter() As Integer) As Belmebex.Model.FrameInfoProfileHeaderDTO
            counter = HandleCounter(counter)
            If (ShouldBreak(counter)) Then
                Return Nothing
            End If

            If source Is Nothing OrElse target Is Nothing Then Return Nothing
            target.FR = source.FR
            target.Version = source.Version
            target.FrameValue = source.FrameValue
            target.FrameContext = source.FrameContext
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
        ''' Creates a new ComponentGroupDTO carrying 18 members from source, all assigned as they
        ''' stand. RegulationDTO and ComponentFunctionDTO below assign the same 18 member names, so
        ''' a change to the shared set usually means editing all six overloads.
        ''' </summary>
        Public Shared Function Copy(ByVal source As Belmebex.Model.ComponentGroupDTO) As Belmebex.Model.ComponentGroupDTO
            If source Is Nothing Then Return Nothing
            Dim target As New Belmebex.Model.ComponentGroupDTO With
            {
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
            Return target
        End Function

        ''' <summary>
        ''' Writes the same 18 members as the one-argument form onto the caller's target and returns
        ''' it. It returns Nothing when ShouldBreak reports a break or when either argument is
        ''' Nothing.
        ''' </summary>
        Public Shared Function Copy(ByVal source As Belmebex.Model.ComponentGroupDTO, ByVal target As Belmebex.Model.ComponentGroupDTO, ParamArray counter() As Integer) As Belmebex.Model.ComponentGroupDTO
            counter = HandleCounter(counter)
            If (ShouldBreak(counter)) Then
                Return Nothing
            End If

            If source Is Nothing OrElse target Is Nothing Then Return Nothing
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
            Return target
        End Function

        ''' <summary>
        ''' FrameSectionDTO carries nine members here, fewer than the frame profile copies. No
        ''' Position, flag, frequency or text members are assigned for this type.
        ''' </summary>
        Public Shared Function Copy(ByVal source As Belmebex.Model.FrameSectionDTO) As Belmebex.Model.FrameSectionDTO
            If source Is Nothing Then Return Nothing
            Dim target As New Belmebex.Model.FrameSectionDTO With
            {
                .ID = source.ID,
                .FrameValue = source.FrameValue,
                .Version = source.Version,
                .IP = source.IP,
                .IP_Version = source.IP_Version,
                .Sequence = source.Sequence,
                .LastScheduled = source.LastScheduled,
                .LastCount = source.LastCount,
                .LastValue = source.LastValue
            }
            Return target
        End Function

        ''' <summary>
        ''' For example, Copy(src, dst) with no counter and no break leaves dst holding src's nine
        ''' listed values and returns dst. Any other member of dst is unchanged.
        ''' </summary>
        Public Shared Function Copy(ByVal source As Belmebex.Model.FrameSectionDTO, ByVal target As Belmebex.Model.FrameSectionDTO, ParamArray counter() As Integer) As Belmebex.Model.FrameSectionDTO
            counter = HandleCounter(counter)
            If (ShouldBreak(counter)) Then
                Return Nothing
            End If

            If source Is Nothing OrElse target Is Nothing Then Return Nothing
            target.ID = source.ID
            target.FrameValue = source.FrameValue
            target.Version = source.Version
            target.IP = source.IP
            target.IP_Version = source.IP_Version
            target.Sequence = source.Sequence
            target.LastScheduled = source.LastScheduled
            target.LastCount = source.LastCount
            target.LastValue = source.LastValue
            Return target
        End Function

        ''' <summary>
        ''' Creates a new RegulationDTO from source with the same 18 member names as the component
        ''' group copy. ObjectType and UNIQUE_ID are listed in the opposite order.
        ''' </summary>
        Public Shared Function Copy(ByVal source As Belmebex.Model.RegulationDTO) As Belmebex.Model.RegulationDTO
            If source Is Nothing Then Return Nothing
            Dim target As New Belmebex.Model.RegulationDTO With
            {
                .ID = source.ID,
                .ShortDescription = source.ShortDescription,
                .Description = source.Description,
                .ObjectType = source.ObjectType,
                .UNIQUE_ID = source.UNIQUE_ID,
                .LifecycleVersion = source.LifecycleVersion,
                .LifeCycleDescription = source.LifeCycleDescription,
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
            Return target
        End Function

        ''' <summary>
        ''' Two-argument regulation copy: after the counter, break and null checks, assigns the 18
        ''' members in the same order as the one-argument form and returns target.
        ''' </summary>
        Public Shared Function Copy(ByVal source As Belmebex.Model.RegulationDTO, ByVal target As Belmebex.Model.RegulationDTO, ParamArray counter() As Integer) As Belmebex.Model.RegulationDTO
            counter = HandleCounter(counter)
            If (ShouldBreak(counter)) Then
                Return Nothing
            End If

            If source Is Nothing OrElse target Is Nothing Then Return Nothing
            target.ID = source.ID
            target.ShortDescription = source.ShortDescription
            target.Description = source.Description
            target.ObjectType = source.ObjectType
            target.UNIQUE_ID = source.UNIQUE_ID
            target.LifecycleVersion = source.LifecycleVersion
            target.LifeCycleDescription = source.LifeCycleDescription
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
            Return target
        End Function

        ''' <summary>
        ''' UnitDTO copies eight members. ConversionFactor is assigned unchanged; no arithmetic is
        ''' applied to it here, so a copied unit converts exactly as its source does.
        ''' </summary>
        Public Shared Function Copy(ByVal source As Belmebex.Model.UnitDTO) As Belmebex.Model.UnitDTO
            If source Is Nothing Then Return Nothing
            Dim target As New Belmebex.Model.UnitDTO With
            {
                .ID = source.ID,
                .Unit = source.Unit,
                .UnitType = source.UnitType,
                .ConversionFactor = source.ConversionFactor,
                .ObjectType = source.ObjectType,
                .Translations = source.Translations,
                .LocalizableProperties = source.LocalizableProperties,
                .LogHistory = source.LogHistory
            }
            Return target
        End Function

        ''' <summary>
        ''' Writes the eight unit members onto target and returns it. It returns Nothing under the
        ''' same break and null conditions as the other two-argument overloads.
        ''' </summary>
        Public Shared Function Copy(ByVal source As Belmebex.Model.UnitDTO, ByVal target As Belmebex.Model.UnitDTO, ParamArray counter() As Integer) As Belmebex.Model.UnitDTO
            counter = HandleCounter(counter)
            If (ShouldBreak(counter)) Then
                Return Nothing
            End If

            If source Is Nothing OrElse target Is Nothing Then Return Nothing
            target.ID = source.ID
            target.Unit = source.Unit
            target.UnitType = source.UnitType
            target.ConversionFactor = source.ConversionFactor
            target.ObjectType = source.ObjectType
            target.Translations = source.Translations
            target.LocalizableProperties = source.LocalizableProperties
            target.LogHistory = source.LogHistory
            Return target
        End Function

        ''' <summary>
        ''' Creates a new ComponentFunctionDTO with the same 18 member names and order as the
        ''' component group copy. A Nothing source gives Nothing.
        ''' </summary>
        Public Shared Function Copy(ByVal source As Belmebex.Model.ComponentFunctionDTO) As Belmebex.Model.ComponentFunctionDTO
            If source Is Nothing Then Return Nothing
            Dim target As New Belmebex.Model.ComponentFunctionDTO With
            {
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
            Return target
        End Function

        ''' <summary>
        ''' Writes those 18 members onto target after the shared counter, break and null checks and
        ''' returns target.
        ''' </summary>
        Public Shared Function Copy(ByVal source As Belmebex.Model.ComponentFunctionDTO, ByVal target As Belmebex.Model.ComponentFunctionDTO, ParamArray counter() As Integer) As Belmebex.Model.ComponentFunctionDTO
            counter = HandleCounter(counter)
            If (ShouldBreak(counter)) Then
                Return Nothing
            End If

            If source Is Nothing OrElse target Is Nothing Then Return Nothing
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
            Return target
        End Function

        ''' <summary>
        ''' Creates a new ExplodeComponentDataContextDTO from source. ComponentList and Format are
        ''' assigned as they stand, so a shared list stays shared. SelectedComponent is instead
        ''' passed through the Copy overload that matches its type, so the new context gets whatever
        ''' that call returns.
        ''' </summary>
        Public Shared Function Copy(ByVal source As Belmebex.Model.ExplodeComponentDataContextDTO) As Belmebex.Model.ExplodeComponentDataContextDTO
            If source Is Nothing Then Return Nothing
            ' The nested Copy call runs while the initializer is evaluated. If it throws, no
            ' context is returned.
            Dim target As New Belmebex.Model.ExplodeComponentDataContextDTO With
            {
                .ComponentList = source.ComponentList,
                .SelectedComponent = Copy(source.SelectedComponent),
                .Format = source.Format
            }
            Return target
        End Function

        ''' <summary>
        ''' Unlike the one-argument form, this overload assigns SelectedComponent directly instead
        ''' of passing it through Copy. A target filled here therefore holds the same
        ''' SelectedComponent value as source, while the one-argument form holds the result of a
        ''' further Copy call.
        ''' </summary>
        Public Shared Function Copy(ByVal source As Belmebex.Model.ExplodeComponentDataContextDTO, ByVal target As Belmebex.Model.ExplodeComponentDataContextDTO, ParamArray counter() As Integer) As Belmebex.Model.ExplodeComponentDataContextDTO
            counter = HandleCounter(counter)
            If (ShouldBreak(counter)) Then
                Return Nothing
            End If

            If source Is Nothing OrElse target Is Nothing Then Return Nothing
            target.ComponentList = source.ComponentList
            ' A direct assignment: target and source refer to the same selected component
            ' afterward if that member is a reference type.
            target.SelectedComponent = source.SelectedComponent
            target.Format = source.Format
            Return target
        End Function

        ''' <summary>
        ''' Creates a new ComponentListDataContextDTO from source. ComponentList is shared as it
        ''' stands, and SelectedComponent goes through the matching Copy overload, the same pattern
        ''' as the explode context without Format.
        ''' </summary>
        Public Shared Function Copy(ByVal source As Belmebex.Model.ComponentListDataContextDTO) As Belmebex.Model.ComponentListDataContextDTO
            If source Is Nothing Then Return Nothing
            Dim target As New Belmebex.Model.ComponentListDataContextDTO With
            {
                .ComponentList = source.ComponentList,
                .SelectedComponent = Copy(source.SelectedComponent)
            }
            Return target
        End Function

        ''' <summary>
        ''' Assigns ComponentList and SelectedComponent directly onto target after the counter,
        ''' break and null checks, then returns target.
        ''' </summary>
        Public Shared Function Copy(ByVal source As Belmebex.Model.ComponentListDataContextDTO, ByVal target As Belmebex.Model.ComponentListDataContextDTO, ParamArray counter() As Integer) As Belmebex.Model.ComponentListDataContextDTO
            counter = HandleCounter(counter)
            If (ShouldBreak(counter)) Then
                Return Nothing
            End If

            If source Is Nothing OrElse target Is Nothing Then Return Nothing
            target.ComponentList = source.ComponentList
            ' Here SelectedComponent is not passed through Copy, unlike in the one-argument form
            ' above.
            target.SelectedComponent = source.SelectedComponent
            Return target
        End Function

        ''' <summary>
        ''' Creates a new ReconstitutionContextDTO from source. ComponentList and Option are
        ''' assigned as they stand, and SelectedComponent is passed through the Copy overload that
        ''' matches its type.
        ''' </summary>
        Public Shared Function Copy(ByVal source As Belmebex.Model.ReconstitutionContextDTO) As Belmebex.Model.ReconstitutionContextDTO
            If source Is Nothing Then Return Nothing
            Dim target As New Belmebex.Model.ReconstitutionContextDTO With
            {
                .ComponentList = source.ComponentList,
                .SelectedComponent = Copy(source.SelectedComponent),
                .Option = source.Option
            }
            Return target
        End Function

        ''' <summary>
        ''' Assigns ComponentList, SelectedComponent and Option directly onto target and returns it.
        ''' A break or a Nothing argument returns Nothing with target unchanged.
        ''' </summary>
        Public Shared Function Copy(ByVal source As Belmebex.Model.ReconstitutionContextDTO, ByVal target As Belmebex.Model.ReconstitutionContextDTO, ParamArray counter() As Integer) As Belmebex.Model.ReconstitutionContextDTO
            counter = HandleCounter(counter)
            If (ShouldBreak(counter)) Then
                Return Nothing
            End If

            If source Is Nothing OrElse target Is Nothing Then Return Nothing
            target.ComponentList = source.ComponentList
            ' A direct assignment here, whereas the one-argument form routes this member through
            ' Copy.
            target.SelectedComponent = source.SelectedComponent
            target.Option = source.Option
            Return target
        End Function

        ''' <summary>
        ''' Creates a new ReconstitutionValidationResultDTO from source. Type is assigned as it
        ''' stands, while SourceComponent and ReconstitutionComponent are each passed through the
        ''' Copy overload matching their types, so both nested members come from separate Copy
        ''' calls.
        ''' </summary>
        Public Shared Function Copy(ByVal source As Belmebex.Model.ReconstitutionValidationResultDTO) As Belmebex.Model.ReconstitutionValidationResultDTO
            If source Is Nothing Then Return Nothing
            ' Type is evaluated first, then the two nested Copy calls, each of which handles its
            ' own Nothing check for the component it receives.
            Dim target As New Belmebex.Model.ReconstitutionValidationResultDTO With
            {
                .Type = source.Type,
                .SourceComponent = Copy(source.SourceComponent),
                .ReconstitutionComponent = Copy(source.ReconstitutionComponent)
            }
            Return target
        End Function

        ''' <summary>
        ''' Assigns Type, SourceComponent and ReconstitutionComponent directly onto target, with no
        ''' nested Copy calls. After this call, target and source hold the same component values.
        ''' </summary>
        Public Shared Function Copy(ByVal source As Belmebex.Model.ReconstitutionValidationResultDTO, ByVal target As Belmebex.Model.ReconstitutionValidationResultDTO, ParamArray counter() As Integer) As Belmebex.Model.ReconstitutionValidationResultDTO
            counter = HandleCounter(counter)
            If (ShouldBreak(counter)) Then
                Return Nothing
            End If

            If source Is Nothing OrElse target Is Nothing Then Return Nothing
            target.Type = source.Type
            ' These two members are assigned as they stand, unlike in the one-argument form, where
            ' each goes through Copy.
            target.SourceComponent = source.SourceComponent
            target.ReconstitutionComponent = source.ReconstitutionComponent
            Return target
        End Function

        ''' <summary>
        ''' Creates a new SourceComponentDTO from ShortDescription and ReconstitutedQuantity. The
        ''' quantity is assigned unchanged, with no conversion or rounding here.
        ''' </summary>
        Public Shared Function Copy(ByVal source As Belmebex.Model.SourceComponentDTO) As Belmebex.Model.SourceComponentDTO
            If source Is Nothing Then Return Nothing
            Dim target As New Belmebex.Model.SourceComponentDTO With
            {
                .ShortDescription = source.ShortDescription,
                .ReconstitutedQuantity = source.ReconstitutedQuantity
            }
            Return target
        End Function

        ''' <summary>
        ''' Writes ShortDescription and ReconstitutedQuantity onto target and returns it. It returns
        ''' Nothing with target unchanged on a break or when either argument is Nothing.
        ''' </summary>
        Public Shared Function Copy(ByVal source As Belmebex.Model.SourceComponentDTO, ByVal target As Belmebex.Model.SourceComponentDTO, ParamArray counter() As Integer) As Belmebex.Model.SourceComponentDTO
            counter = HandleCounter(counter)
            If (ShouldBreak(counter)) Then
                Return Nothing
            End If

            If source Is Nothing OrElse target Is Nothing Then Return Nothing
            target.ShortDescription = source.ShortDescription
            target.ReconstitutedQuantity = source.ReconstitutedQuantity
            Return target
        End Function

        ''' <summary>
        ''' Creates a new ReconstitutionComponentDTO carrying ShortDescription, QuantityNeeded and
        ''' QuantityAvailable. No comparison between the two quantities is made here, so a copy
        ''' keeps them exactly as they were.
        ''' </summary>
        Public Shared Function Copy(ByVal source As Belmebex.Model.ReconstitutionComponentDTO) As Belmebex.Model.ReconstitutionComponentDTO
            If source Is Nothing Then Return Nothing
            Dim target As New Belmebex.Model.ReconstitutionComponentDTO With
            {
                .ShortDescription = source.ShortDescription,
                .QuantityNeeded = source.QuantityNeeded,
                .QuantityAvailable = source.QuantityAvailable
            }
            Return target
        End Function

        ''' <summary>
        ''' Writes the three reconstitution component members onto target after the counter, break
        ''' and null checks and returns target.
        ''' </summary>
        Public Shared Function Copy(ByVal source As Belmebex.Model.ReconstitutionComponentDTO, ByVal target As Belmebex.Model.ReconstitutionComponentDTO, ParamArray counter() As Integer) As Belmebex.Model.ReconstitutionComponentDTO
            counter = HandleCounter(counter)
            If (ShouldBreak(counter)) Then
                Return Nothing
            End If

            If source Is Nothing OrElse target Is Nothing Then Return Nothing
            target.ShortDescription = source.ShortDescription
            target.QuantityNeeded = source.QuantityNeeded
            target.QuantityAvailable = source.QuantityAvailable
            Return target
        End Function

        ''' <summary>
        ''' Creates a new ComponentListComponentsDTO whose only assigned member is ComponentList,
        ''' taken as it stands, so the new object and source share the same list if it is a
        ''' reference type.
        ''' </summary>
        Public Shared Function Copy(ByVal source As Belmebex.Model.ComponentListComponentsDTO) As Belmebex.Model.ComponentListComponentsDTO
            If source Is Nothing Then Return Nothing
            Dim target As New Belmebex.Model.ComponentListComponentsDTO With
            {
                .ComponentList = source.ComponentList
            }
            Return target
        End Function

        ''' <summary>
        ''' Assigns ComponentList onto target and returns it. As in every two-argument overload
        ''' here, the counter is handled and checked before the Nothing test.
        ''' </summary>
        Public Shared Function Copy(ByVal source As Belmebex.Model.ComponentListComponentsDTO, ByVal target As Belmebex.Model.ComponentListComponentsDTO, ParamArray counter() As Integer) As Belmebex.Model.ComponentListComponentsDTO
            counter = HandleCounter(counter)
            If (ShouldBreak(counter)) Then
                Return Nothing
            End If

            If source Is Nothing OrElse target Is Nothing Then Return Nothing
            ' Replaces target's ComponentList with source's value as it stands, so any list target
            ' held before is no longer referenced through target.
            target.ComponentList = source.ComponentList
            Return target
        End Function

End Class
