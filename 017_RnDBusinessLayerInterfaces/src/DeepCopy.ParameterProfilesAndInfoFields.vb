' Copies DTOs property by property for bill-of-material implosion results, parameter profile
' headers, full parameter profiles, info fields and full info fields. Each of these types has a
' Copy overload that overwrites a caller-supplied target. That overload first passes a counter
' array through HandleCounter and ShouldBreak, then checks for null. The header, full profile and
' info-field types also have a one-argument Copy that builds and fills a new instance. Most
' properties are assigned as they stand, so a reference-type value ends up shared between source
' and result. Only the one-argument info-field overloads send four nested properties through
' further Copy overloads.
Imports RnD.BusinessLayer.Interfaces.Model

Partial Public Class DeepCopy

  ''' <summary>
  ''' Overwrites three properties of an existing implosion DTO. No one-argument form for this type
  ''' sits beside it, so a caller wanting a fresh copy must create the target itself and pass it in.
  ''' </summary>
  Public Shared Function Copy(source As BillOfMaterialImplosionDTO, target As BillOfMaterialImplosionDTO, ParamArray counter As Integer()) As BillOfMaterialImplosionDTO

    ' Because counter is a ParamArray, a caller may leave it out. It then arrives as an empty
    ' array rather than Nothing, and HandleCounter's result replaces it before ShouldBreak reads
    ' it.
    counter = HandleCounter(counter)

    ' This test runs before the null test, so a break yields Nothing even when both objects are
    ' present. In that case the target is left exactly as it was.
    If ShouldBreak(counter) Then Return Nothing
    ' A null source or target also yields Nothing without touching anything. A caller cannot tell
    ' this outcome from a break, because both return the same value.
    If source Is Nothing OrElse target Is Nothing Then Return Nothing


    ' Only these three values are transferred; any other state the target holds is kept.
    target.RootSpecValue = source.RootSpecValue
    target.ImplosionId = source.ImplosionId
    ' Results is assigned as is. If it holds a reference type, the target and the source then
    ' point at the same instance, and a change made through one is visible through the other.
    target.Results = source.Results

    ' The same object that was passed in is returned, not a new one. A caller may use the return
    ' value or keep using its own reference.
    Return target
  End Function

  ''' <summary>
  ''' Builds a new header object from source without any counter check. Nested state is shared
  ''' rather than duplicated, because every property is assigned directly.
  ''' </summary>
  Public Shared Function Copy(source As ParameterProfileHeaderDTO) As ParameterProfileHeaderDTO
    ' A null source gives Nothing, and no object is created.
    If source Is Nothing Then Return Nothing

    ' Properties not assigned below keep whatever the parameterless constructor gives them. A
    ' property added to the DTO later stays at that default until a line is added here.
    Dim Cpy As ParameterProfileHeaderDTO = New ParameterProfileHeaderDTO
    ' Access flags are copied unchanged, so the copy grants exactly what the source granted.
    Cpy.AllowModify = source.AllowModify
    Cpy.AccessRight = source.AccessRight
    Cpy.CONTEXT = source.CONTEXT
    Cpy.CONTEXT_KEY1 = source.CONTEXT_KEY1
    Cpy.CONTEXT_KEY2 = source.CONTEXT_KEY2
    Cpy.CONTEXT_KEY3 = source.CONTEXT_KEY3
    Cpy.CONTEXT_KEY4 = source.CONTEXT_KEY4
    Cpy.CONTEXT_KEY5 = source.CONTEXT_KEY5
    Cpy.ContextDescription = source.ContextDescription
    Cpy.ContextKey1Description = source.ContextKey1Description
    Cpy.ContextKey2Description = source.ContextKey2Description
    Cpy.ContextKey3Description = source.ContextKey3Description
    Cpy.ContextKey4Description = source.ContextKey4Description
    Cpy.ContextKey5Description = source.ContextKey5Description
    Cpy.ContextKey1Type = source.ContextKey1Type
    Cpy.ContextKey2Type = source.ContextKey2Type
    Cpy.ContextKey3Type = source.ContextKey3Type
    Cpy.ContextKey4Type = source.ContextKey4Type
    Cpy.ContextKey5Type = source.ContextKey5Type
    ' ObjectId, ObjectVersion and UNIQUE_ID are copied as well. The new object therefore carries
    ' the same identity values as the source and cannot be told apart from it by them.
    Cpy.ObjectId = source.ObjectId
    Cpy.ObjectVersion = source.ObjectVersion
    Cpy.Delay = source.Delay
    Cpy.DelayUnit = source.DelayUnit
    Cpy.FrequencyType = source.FrequencyType
    Cpy.FrequencyValue = source.FrequencyValue
    Cpy.FrequencyUnit = source.FrequencyUnit
    Cpy.InvertFrequency = source.InvertFrequency
    ' Schedule-related values such as Delay, the frequency fields and LastScheduled are copied
    ' with the rest, with no adjustment.
    Cpy.LastScheduled = source.LastScheduled
    Cpy.Description = source.Description
    Cpy.Sequence = source.Sequence
    Cpy.LogHistory = source.LogHistory
    Cpy.LifecycleVersion = source.LifecycleVersion
    Cpy.LifeCycleDescription = source.LifeCycleDescription
    ' The effective range is copied as two independent values; no check ties EffectiveFrom to
    ' EffectiveTill.
    Cpy.EffectiveFrom = source.EffectiveFrom
    Cpy.EffectiveTill = source.EffectiveTill
    Cpy.Format = source.Format
    Cpy.AllowAnyParameter = source.AllowAnyParameter
    Cpy.IsTemplate = source.IsTemplate
    Cpy.ConfirmAssignment = source.ConfirmAssignment
    Cpy.NeverCreateMethods = source.NeverCreateMethods
    Cpy.SampleLifeCycleID = source.SampleLifeCycleID
    Cpy.ShortDescription = source.ShortDescription
    Cpy.StatusStyle1 = source.StatusStyle1
    Cpy.InheritAttribute = source.InheritAttribute
    Cpy.LastComment = source.LastComment
    Cpy.LifeCycle = source.LifeCycle
    Cpy.StatusDescription = source.StatusDescription
    Cpy.Status = source.Status
    Cpy.Active = source.Active
    ' AllowModify is written a second time from the same source value, so the copy ends with that
    ' value either way.
    Cpy.AllowModify = source.AllowModify
    Cpy.UNIQUE_ID = source.UNIQUE_ID


    ' A caller receives a distinct header object; only references held inside it may be shared
    ' with source.
    Return Cpy
  End Function

  ''' <summary>
  ''' Writes the same header properties as the one-argument form, but onto an existing target that
  ''' the caller owns and keeps referencing.
  ''' </summary>
  Public Shared Function Copy(source As ParameterProfileHeaderDTO, target As ParameterProfileHeaderDTO, ParamArray counter As Integer()) As ParameterProfileHeaderDTO

    ' An omitted counter reaches HandleCounter as a zero-length array, and the returned array is
    ' what ShouldBreak examines.
    counter = HandleCounter(counter)

    ' A break returns Nothing before any assignment, so a partly overwritten target cannot result
    ' from it.
    If ShouldBreak(counter) Then Return Nothing
    ' This check follows ShouldBreak, so HandleCounter and ShouldBreak still run when source or
    ' target is Nothing.
    If source Is Nothing OrElse target Is Nothing Then Return Nothing


    ' From here every listed property of target is replaced by source's value, even when that
    ' value is Nothing. Target values are never merged with source values.
    target.AllowModify = source.AllowModify
    target.AccessRight = source.AccessRight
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
    ' Identity values are overwritten too, so after the call the target reports source's ObjectId,
    ' ObjectVersion and UNIQUE_ID.
    target.ObjectId = source.ObjectId
    target.ObjectVersion = source.ObjectVersion
    target.Delay = source.Delay
    target.DelayUnit = source.DelayUnit
    target.FrequencyType = source.FrequencyType
    target.FrequencyValue = source.FrequencyValue
    target.FrequencyUnit = source.FrequencyUnit
    target.InvertFrequency = source.InvertFrequency
    target.LastScheduled = source.LastScheduled
    target.Description = source.Description
    target.Sequence = source.Sequence
    target.LogHistory = source.LogHistory
    target.LifecycleVersion = source.LifecycleVersion
    target.LifeCycleDescription = source.LifeCycleDescription
    target.EffectiveFrom = source.EffectiveFrom
    target.EffectiveTill = source.EffectiveTill
    target.Format = source.Format
    target.AllowAnyParameter = source.AllowAnyParameter
    target.IsTemplate = source.IsTemplate
    target.ConfirmAssignment = source.ConfirmAssignment
    target.NeverCreateMethods = source.NeverCreateMethods
    target.SampleLifeCycleID = source.SampleLifeCycleID
    target.ShortDescription = source.ShortDescription
    target.StatusStyle1 = source.StatusStyle1
    target.InheritAttribute = source.InheritAttribute
    target.LastComment = source.LastComment
    target.LifeCycle = source.LifeCycle
    target.StatusDescription = source.StatusDescription
    target.Status = source.Status
    target.Active = source.Active
    target.AllowModify = source.AllowModify
    ' UNIQUE_ID is the last value written; nothing after it reads target.
    target.UNIQUE_ID = source.UNIQUE_ID

    ' Returns the caller's own target, now holding source's values.
    Return target
  End Function

  ''' <summary>
  ''' Repeats the header property list in the same order and then adds AccessRights, Attributes,
  ''' ParameterDefinitions, Translations and LocalizableProperties.
  ''' </summary>
  Public Shared Function Copy(source As ParameterProfileFullDTO) As ParameterProfileFullDTO
    If source Is Nothing Then Return Nothing

    ' Starts from a fresh full profile. Any property the DTO has beyond those listed keeps the
    ' constructor's value.
    Dim Cpy As ParameterProfileFullDTO = New ParameterProfileFullDTO
    Cpy.AllowModify = source.AllowModify
    Cpy.AccessRight = source.AccessRight
    Cpy.CONTEXT = source.CONTEXT
    Cpy.CONTEXT_KEY1 = source.CONTEXT_KEY1
    Cpy.CONTEXT_KEY2 = source.CONTEXT_KEY2
    Cpy.CONTEXT_KEY3 = source.CONTEXT_KEY3
    Cpy.CONTEXT_KEY4 = source.CONTEXT_KEY4
    Cpy.CONTEXT_KEY5 = source.CONTEXT_KEY5
    Cpy.ContextDescription = source.ContextDescription
    Cpy.ContextKey1Description = source.ContextKey1Description
    Cpy.ContextKey2Description = source.ContextKey2Description
    Cpy.ContextKey3Description = source.ContextKey3Description
    Cpy.ContextKey4Description = source.ContextKey4Description
    Cpy.ContextKey5Description = source.ContextKey5Description
    Cpy.ContextKey1Type = source.ContextKey1Type
    Cpy.ContextKey2Type = source.ContextKey2Type
    Cpy.ContextKey3Type = source.ContextKey3Type
    Cpy.ContextKey4Type = source.ContextKey4Type
    Cpy.ContextKey5Type = source.ContextKey5Type
    Cpy.ObjectId = source.ObjectId
    Cpy.ObjectVersion = source.ObjectVersion
    Cpy.Delay = source.Delay
    Cpy.DelayUnit = source.DelayUnit
    Cpy.FrequencyType = source.FrequencyType
    Cpy.FrequencyValue = source.FrequencyValue
    Cpy.FrequencyUnit = source.FrequencyUnit
    Cpy.InvertFrequency = source.InvertFrequency
    Cpy.LastScheduled = source.LastScheduled
    Cpy.Description = source.Description
    Cpy.Sequence = source.Sequence
    Cpy.LogHistory = source.LogHistory
    Cpy.LifecycleVersion = source.LifecycleVersion
    Cpy.LifeCycleDescription = source.LifeCycleDescription
    Cpy.EffectiveFrom = source.EffectiveFrom
    Cpy.EffectiveTill = source.EffectiveTill
    Cpy.Format = source.Format
    Cpy.AllowAnyParameter = source.AllowAnyParameter
    Cpy.IsTemplate = source.IsTemplate
    Cpy.ConfirmAssignment = source.ConfirmAssignment
    Cpy.NeverCreateMethods = source.NeverCreateMethods
    Cpy.SampleLifeCycleID = source.SampleLifeCycleID
    Cpy.ShortDescription = source.ShortDescription
    Cpy.StatusStyle1 = source.StatusStyle1
    Cpy.InheritAttribute = source.InheritAttribute
    Cpy.LastComment = source.LastComment
    Cpy.LifeCycle = source.LifeCycle
    Cpy.StatusDescription = source.StatusDescription
    Cpy.Status = source.Status
    Cpy.Active = source.Active
    Cpy.AllowModify = source.AllowModify
    Cpy.UNIQUE_ID = source.UNIQUE_ID
    ' These five extra properties are assigned directly and not passed through another Copy. If
    ' they are reference types, edits to their contents through the copy also show up in source.
    Cpy.AccessRights = source.AccessRights
    Cpy.Attributes = source.Attributes
    Cpy.ParameterDefinitions = source.ParameterDefinitions
    Cpy.Translations = source.Translations
    Cpy.LocalizableProperties = source.LocalizableProperties

    ' Returns the new full profile; its own scalar values are independent of source, its shared
    ' references are not.
    Return Cpy
  End Function

  ''' <summary>
  ''' Target form for full profiles. It adds the same five properties after the header list and
  ''' follows the same gate order: counter, break, then nulls.
  ''' </summary>
  Public Shared Function Copy(source As ParameterProfileFullDTO, target As ParameterProfileFullDTO, ParamArray counter As Integer()) As ParameterProfileFullDTO

    ' The counter array passes through HandleCounter exactly as in the other target overloads.
    counter = HandleCounter(counter)

    ' A break returns Nothing with target untouched, just as a null input does.
    If ShouldBreak(counter) Then Return Nothing
    If source Is Nothing OrElse target Is Nothing Then Return Nothing


    ' Every property below is overwritten on target; none is skipped when source holds Nothing.
    target.AllowModify = source.AllowModify
    target.AccessRight = source.AccessRight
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
    target.ObjectId = source.ObjectId
    target.ObjectVersion = source.ObjectVersion
    target.Delay = source.Delay
    target.DelayUnit = source.DelayUnit
    target.FrequencyType = source.FrequencyType
    target.FrequencyValue = source.FrequencyValue
    target.FrequencyUnit = source.FrequencyUnit
    target.InvertFrequency = source.InvertFrequency
    target.LastScheduled = source.LastScheduled
    target.Description = source.Description
    target.Sequence = source.Sequence
    target.LogHistory = source.LogHistory
    target.LifecycleVersion = source.LifecycleVersion
    target.LifeCycleDescription = source.LifeCycleDescription
    target.EffectiveFrom = source.EffectiveFrom
    target.EffectiveTill = source.EffectiveTill
    target.Format = source.Format
    target.AllowAnyParameter = source.AllowAnyParameter
    target.IsTemplate = source.IsTemplate
    target.ConfirmAssignment = source.ConfirmAssignment
    target.NeverCreateMethods = source.NeverCreateMethods
    target.SampleLifeCycleID = source.SampleLifeCycleID
    target.ShortDescription = source.ShortDescription
    target.StatusStyle1 = source.StatusStyle1
    target.InheritAttribute = source.InheritAttribute
    target.LastComment = source.LastComment
    target.LifeCycle = source.LifeCycle
    target.StatusDescription = source.StatusDescription
    target.Status = source.Status
    target.Active = source.Active
    target.AllowModify = source.AllowModify
    target.UNIQUE_ID = source.UNIQUE_ID
    ' These five are assigned as they stand, so target and source share whatever instances they
    ' hold.
    target.AccessRights = source.AccessRights
    target.Attributes = source.Attributes
    target.ParameterDefinitions = source.ParameterDefinitions
    target.Translations = source.Translations
    target.LocalizableProperties = source.LocalizableProperties


    ' The returned reference equals the target argument.
    Return target
  End Function

  ''' <summary>
  ''' Builds a new info field. Unlike the profile copies, four nested values are handed to other
  ''' Copy overloads instead of being assigned directly.
  ''' </summary>
  Public Shared Function Copy(source As InfoFieldDTO) As InfoFieldDTO
    ' A null source gives Nothing without building anything.
    If source Is Nothing Then Return Nothing

    ' Properties not written below keep their constructor defaults on the new object.
    Dim Cpy As InfoFieldDTO = New InfoFieldDTO
    Cpy.AllowModify = source.AllowModify
    Cpy.AccessRight = source.AccessRight
    Cpy.ParentId = source.ParentId
    Cpy.ParentVersion = source.ParentVersion
    Cpy.InfoCard = source.InfoCard
    Cpy.InfoCardVersion = source.InfoCardVersion
    Cpy.InfoCardNodeNumber = source.InfoCardNodeNumber
    Cpy.ID = source.ID
    Cpy.ShortDescription = source.ShortDescription
    Cpy.InfoFieldNodeNumber = source.InfoFieldNodeNumber
    Cpy.TabIndexNumber = source.TabIndexNumber
    Cpy.ObjectVersion = source.ObjectVersion
    Cpy.Align = source.Align
    ' Both InfoFieldValue and InfoFieldValueF are copied independently; neither is derived from
    ' the other here.
    Cpy.InfoFieldValue = source.InfoFieldValue
    Cpy.InfoFieldValueF = source.InfoFieldValueF
    Cpy.Format = source.Format
    Cpy.PositionX = source.PositionX
    Cpy.PositionY = source.PositionY
    Cpy.IsProtected = source.IsProtected
    Cpy.IsMandatory = source.IsMandatory
    Cpy.IsHidden = source.IsHidden
    Cpy.DisplayTitle = source.DisplayTitle
    Cpy.DisplayLength = source.DisplayLength
    Cpy.DisplayType = source.DisplayType
    Cpy.DisplayRows = source.DisplayRows
    Cpy.InfoFieldClass = source.InfoFieldClass
    Cpy.LogHistory = source.LogHistory
    Cpy.LifeCycle = source.LifeCycle
    Cpy.LifecycleVersion = source.LifecycleVersion
    Cpy.LifeCycleDescription = source.LifeCycleDescription
    Cpy.SampleLifeCycleID = source.SampleLifeCycleID
    Cpy.LookUpPtr = source.LookUpPtr
    Cpy.StatusStyle1 = source.StatusStyle1
    ' Documents, DocumentHeaders, ValueList and the SQL values are assigned directly, so they are
    ' shared with source when they are reference types.
    Cpy.Documents = source.Documents
    Cpy.DocumentHeaders = source.DocumentHeaders
    Cpy.ValueList = source.ValueList
    Cpy.SqlValue = source.SqlValue
    Cpy.SqlMetaData = source.SqlMetaData
    ' SpinInformation and ParameterSpecSetGrid go through the Copy overload matching each
    ' property's declared type, and whatever that overload returns is stored. Changing either
    ' property's type changes which overload is chosen.
    Cpy.SpinInformation = Copy(source.SpinInformation)
    Cpy.ParameterSpecSetGrid = Copy(source.ParameterSpecSetGrid)
    Cpy.ReferencedObject = source.ReferencedObject
    Cpy.ReferencedObjectType = source.ReferencedObjectType
    Cpy.EffectiveFrom = source.EffectiveFrom
    Cpy.EffectiveTill = source.EffectiveTill
    Cpy.DefaultValueType = source.DefaultValueType
    Cpy.ValidationCF = source.ValidationCF
    Cpy.PostAction = source.PostAction
    Cpy.InheritAttribute = source.InheritAttribute
    Cpy.Comment = source.Comment
    Cpy.CommentRequired = source.CommentRequired
    Cpy.LastComment = source.LastComment
    Cpy.IsNewEntity = source.IsNewEntity
    Cpy.ValidationIsOverruled = source.ValidationIsOverruled
    Cpy.CalculationFormula = source.CalculationFormula
    Cpy.Identifier = source.Identifier
    Cpy.SpreadSheet = source.SpreadSheet
    ' Translations and LocalizableProperties are assigned as is, unlike the four nested values
    ' that pass through Copy.
    Cpy.Translations = source.Translations
    Cpy.LocalizableProperties = source.LocalizableProperties
    ' AllowModify is written again with the same source value.
    Cpy.AllowModify = source.AllowModify
    Cpy.Active = source.Active
    Cpy.Status = source.Status
    Cpy.StatusDescription = source.StatusDescription
    Cpy.UNIQUE_ID = source.UNIQUE_ID
    ' BillOfMaterial and ComponentList likewise pass through their type's Copy overload before
    ' being stored on the new object.
    Cpy.BillOfMaterial = Copy(source.BillOfMaterial)
    Cpy.ComponentList = Copy(source.ComponentList)
    ' The layout values after the nested copies are assigned directly again.
    Cpy.RadioButtonGroup = source.RadioButtonGroup
    Cpy.LayoutDetails = source.LayoutDetails
    Cpy.LayoutId = source.LayoutId

    ' Returns the new info field. Its four Copy-routed values come from those overloads; the rest
    ' are the source's values or references.
    Return Cpy
  End Function

  ''' <summary>
  ''' Target form for info fields. It checks counter and nulls like the other target overloads, then
  ''' assigns every property directly.
  ''' </summary>
  Public Shared Function Copy(source As InfoFieldDTO, target As InfoFieldDTO, ParamArray counter As Integer()) As InfoFieldDTO

    ' An omitted counter arrives as an empty array and is replaced by HandleCounter's result.
    counter = HandleCounter(counter)

    ' ShouldBreak is consulted before the null check; either outcome returns Nothing and leaves
    ' target unchanged.
    If ShouldBreak(counter) Then Return Nothing
    If source Is Nothing OrElse target Is Nothing Then Return Nothing


    ' From here each listed property on target takes source's value outright.
    target.AllowModify = source.AllowModify
    target.AccessRight = source.AccessRight
    target.ParentId = source.ParentId
    target.ParentVersion = source.ParentVersion
    target.InfoCard = source.InfoCard
    target.InfoCardVersion = source.InfoCardVersion
    target.InfoCardNodeNumber = source.InfoCardNodeNumber
    target.ID = source.ID
    target.ShortDescription = source.ShortDescription
    target.InfoFieldNodeNumber = source.InfoFieldNodeNumber
    target.TabIndexNumber = source.TabIndexNumber
    target.ObjectVersion = source.ObjectVersion
    target.Align = source.Align
    target.InfoFieldValue = source.InfoFieldValue
    target.InfoFieldValueF = source.InfoFieldValueF
    target.Format = source.Format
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
    target.LifeCycle = source.LifeCycle
    target.LifecycleVersion = source.LifecycleVersion
    target.LifeCycleDescription = source.LifeCycleDescription
    target.SampleLifeCycleID = source.SampleLifeCycleID
    target.LookUpPtr = source.LookUpPtr
    target.StatusStyle1 = source.StatusStyle1
    target.Documents = source.Documents
    target.DocumentHeaders = source.DocumentHeaders
    target.ValueList = source.ValueList
    target.SqlValue = source.SqlValue
    target.SqlMetaData = source.SqlMetaData
    ' Unlike the one-argument form, SpinInformation and ParameterSpecSetGrid are assigned directly
    ' here. After the call, target and source hold the same nested objects.
    target.SpinInformation = source.SpinInformation
    target.ParameterSpecSetGrid = source.ParameterSpecSetGrid
    target.ReferencedObject = source.ReferencedObject
    target.ReferencedObjectType = source.ReferencedObjectType
    target.EffectiveFrom = source.EffectiveFrom
    target.EffectiveTill = source.EffectiveTill
    target.DefaultValueType = source.DefaultValueType
    target.ValidationCF = source.ValidationCF
    target.PostAction = source.PostAction
    target.InheritAttribute = source.InheritAttribute
    target.Comment = source.Comment
    target.CommentRequired = source.CommentRequired
    target.LastComment = source.LastComment
    target.IsNewEntity = source.IsNewEntity
    target.ValidationIsOverruled = source.ValidationIsOverruled
    target.CalculationFormula = source.CalculationFormula
    target.Identifier = source.Identifier
    target.SpreadSheet = source.SpreadSheet
    target.Translations = source.Translations
    target.LocalizableProperties = source.LocalizableProperties
    target.AllowModify = source.AllowModify
    target.Active = source.Active
    target.Status = source.Status
    target.StatusDescription = source.StatusDescription
    target.UNIQUE_ID = source.UNIQUE_ID
    ' BillOfMaterial and ComponentList are also assigned by reference here instead of going
    ' through Copy, in contrast to the one-argument overload.
    target.BillOfMaterial = source.BillOfMaterial
    target.ComponentList = source.ComponentList
    target.RadioButtonGroup = source.RadioButtonGroup
    target.LayoutDetails = source.LayoutDetails
    target.LayoutId = source.LayoutId

    ' Returns the caller's target with source's values and shared nested references.
    Return target
  End Function

  ''' <summary>
  ''' Builds a new full info field with the same sequence as the plain info-field copy. It then adds
  ''' CalculationFormulas, the two layout-association lists, Attributes and AccessRights.
  ''' </summary>
  Public Shared Function Copy(source As InfoFieldFullDTO) As InfoFieldFullDTO
    If source Is Nothing Then Return Nothing

    ' A fresh instance is created; constructor defaults remain on anything not listed below.
    Dim Cpy As InfoFieldFullDTO = New InfoFieldFullDTO
    Cpy.AllowModify = source.AllowModify
    Cpy.AccessRight = source.AccessRight
    Cpy.ParentId = source.ParentId
    Cpy.ParentVersion = source.ParentVersion
    Cpy.InfoCard = source.InfoCard
    Cpy.InfoCardVersion = source.InfoCardVersion
    Cpy.InfoCardNodeNumber = source.InfoCardNodeNumber
    Cpy.ID = source.ID
    Cpy.ShortDescription = source.ShortDescription
    Cpy.InfoFieldNodeNumber = source.InfoFieldNodeNumber
    Cpy.TabIndexNumber = source.TabIndexNumber
    Cpy.ObjectVersion = source.ObjectVersion
    Cpy.Align = source.Align
    Cpy.InfoFieldValue = source.InfoFieldValue
    Cpy.InfoFieldValueF = source.InfoFieldValueF
    Cpy.Format = source.Format
    Cpy.PositionX = source.PositionX
    Cpy.PositionY = source.PositionY
    Cpy.IsProtected = source.IsProtected
    Cpy.IsMandatory = source.IsMandatory
    Cpy.IsHidden = source.IsHidden
    Cpy.DisplayTitle = source.DisplayTitle
    Cpy.DisplayLength = source.DisplayLength
    Cpy.DisplayType = source.DisplayType
    Cpy.DisplayRows = source.DisplayRows
    Cpy.InfoFieldClass = source.InfoFieldClass
    Cpy.LogHistory = source.LogHistory
    Cpy.LifeCycle = source.LifeCycle
    Cpy.LifecycleVersion = source.LifecycleVersion
    Cpy.LifeCycleDescription = source.LifeCycleDescription
    Cpy.SampleLifeCycleID = source.SampleLifeCycleID
    Cpy.LookUpPtr = source.LookUpPtr
    Cpy.StatusStyle1 = source.StatusStyle1
    Cpy.Documents = source.Documents
    Cpy.DocumentHeaders = source.DocumentHeaders
    Cpy.ValueList = source.ValueList
    Cpy.SqlValue = source.SqlValue
    Cpy.SqlMetaData = source.SqlMetaData
    ' These two nested values go through their type's Copy overload, as in the plain info-field
    ' form.
    Cpy.SpinInformation = Copy(source.SpinInformation)
    Cpy.ParameterSpecSetGrid = Copy(source.ParameterSpecSetGrid)
    Cpy.ReferencedObject = source.ReferencedObject
    Cpy.ReferencedObjectType = source.ReferencedObjectType
    Cpy.EffectiveFrom = source.EffectiveFrom
    Cpy.EffectiveTill = source.EffectiveTill
    Cpy.DefaultValueType = source.DefaultValueType
    Cpy.ValidationCF = source.ValidationCF
    Cpy.PostAction = source.PostAction
    Cpy.InheritAttribute = source.InheritAttribute
    Cpy.Comment = source.Comment
    Cpy.CommentRequired = source.CommentRequired
    Cpy.LastComment = source.LastComment
    Cpy.IsNewEntity = source.IsNewEntity
    Cpy.ValidationIsOverruled = source.ValidationIsOverruled
    Cpy.CalculationFormula = source.CalculationFormula
    Cpy.Identifier = source.Identifier
    Cpy.SpreadSheet = source.SpreadSheet
    Cpy.Translations = source.Translations
    Cpy.LocalizableProperties = source.LocalizableProperties
    Cpy.AllowModify = source.AllowModify
    Cpy.Active = source.Active
    Cpy.Status = source.Status
    Cpy.StatusDescription = source.StatusDescription
    Cpy.UNIQUE_ID = source.UNIQUE_ID
    ' BillOfMaterial and ComponentList are also routed through Copy before being stored.
    Cpy.BillOfMaterial = Copy(source.BillOfMaterial)
    Cpy.ComponentList = Copy(source.ComponentList)
    Cpy.RadioButtonGroup = source.RadioButtonGroup
    Cpy.LayoutDetails = source.LayoutDetails
    Cpy.LayoutId = source.LayoutId
    ' The five full-only properties are assigned directly, so source and copy share them if they
    ' are reference types.
    Cpy.CalculationFormulas = source.CalculationFormulas
    Cpy.BomItemLayoutAssociations = source.BomItemLayoutAssociations
    Cpy.BomHeaderLayoutAssociations = source.BomHeaderLayoutAssociations
    Cpy.Attributes = source.Attributes
    Cpy.AccessRights = source.AccessRights

    ' Returns the new full info field.
    Return Cpy
  End Function

  ''' <summary>
  ''' Target form for full info fields. It passes the same gates in the same order, then overwrites
  ''' every listed property directly.
  ''' </summary>
  Public Shared Function Copy(source As InfoFieldFullDTO, target As InfoFieldFullDTO, ParamArray counter As Integer()) As InfoFieldFullDTO

    ' Counter handling comes first, with an omitted counter given as an empty array.
    counter = HandleCounter(counter)

    ' A break or a null argument returns Nothing before any property of target is touched.
    If ShouldBreak(counter) Then Return Nothing
    If source Is Nothing OrElse target Is Nothing Then Return Nothing


    ' Each property of target below is replaced by source's value, including Nothing values.
    target.AllowModify = source.AllowModify
    target.AccessRight = source.AccessRight
    target.ParentId = source.ParentId
    target.ParentVersion = source.ParentVersion
    target.InfoCard = source.InfoCard
    target.InfoCardVersion = source.InfoCardVersion
    target.InfoCardNodeNumber = source.InfoCardNodeNumber
    target.ID = source.ID
    target.ShortDescription = source.ShortDescription
    target.InfoFieldNodeNumber = source.InfoFieldNodeNumber
    target.TabIndexNumber = source.TabIndexNumber
    target.ObjectVersion = source.ObjectVersion
    target.Align = source.Align
    target.InfoFieldValue = source.InfoFieldValue
    target.InfoFieldValueF = source.InfoFieldValueF
    target.Format = source.Format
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
    target.LifeCycle = source.LifeCycle
    target.LifecycleVersion = source.LifecycleVersion
    target.LifeCycleDescription = source.LifeCycleDescription
    target.SampleLifeCycleID = source.SampleLifeCycleID
    target.LookUpPtr = source.LookUpPtr
    target.StatusStyle1 = source.StatusStyle1
    target.Documents = source.Documents
    target.DocumentHeaders = source.DocumentHeaders
    target.ValueList = source.ValueList
    target.SqlValue = source.SqlValue
    target.SqlMetaData = source.SqlMetaData
    ' The nested values are assigned by reference here, not through Copy, so target shares them
    ' with source.
    target.SpinInformation = source.SpinInformation
    target.ParameterSpecSetGrid = source.ParameterSpecSetGrid
    target.ReferencedObject = source.ReferencedObject
    target.ReferencedObjectType = source.ReferencedObjectType
    target.EffectiveFrom = source.EffectiveFrom
    target.EffectiveTill = source.EffectiveTill
    target.DefaultValueType = source.DefaultValueType
    target.ValidationCF = source.ValidationCF
    target.PostAction = source.PostAction
    target.InheritAttribute = source.InheritAttribute
    target.Comment = source.Comment
    target.CommentRequired = source.CommentRequired
    target.LastComment = source.LastComment
    target.IsNewEntity = source.IsNewEntity
    target.ValidationIsOverruled = source.ValidationIsOverruled
    target.CalculationFormula = source.CalculationFormula
    target.Identifier = source.Identifier
    target.SpreadSheet = source.SpreadSheet
    target.Translations = source.Translations
    target.LocalizableProperties = source.LocalizableProperties
    target.AllowModify = source.AllowModify
    target.Active = source.Active
    target.Status = source.Status
    target.StatusDescription = source.StatusDescription
    target.UNIQUE_ID = source.UNIQUE_ID
    ' BillOfMaterial and ComponentList are shared with source in the same way.
    target.BillOfMaterial = source.BillOfMaterial
    target.ComponentList = source.ComponentList
    target.RadioButtonGroup = source.RadioButtonGroup
    target.LayoutDetails = source.LayoutDetails
    target.LayoutId = source.LayoutId
    ' The five full-only properties follow the base list and are shared as well.
    target.CalculationFormulas = source.CalculationFormulas
    target.BomItemLayoutAssociations = source.BomItemLayoutAssociations
    target.BomHeaderLayoutAssociations = source.BomHeaderLayoutAssociations
    target.Attributes = source.Attributes
    target.AccessRights = source.AccessRights

    ' Returns the same target instance the caller passed in.
    Return target
  End Function

End Class
