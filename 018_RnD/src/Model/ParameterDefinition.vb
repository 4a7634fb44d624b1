' Wraps a parameter-definition DTO and exposes its fields through IParameterDefinition, reading
' every value from the DTO held by the base class. Read-only properties return DTO fields
' directly. Each settable property compares the incoming value with the stored one, and only on a
' difference writes it into the DTO and calls NotifyPropertyChanged, so repeated assignments of
' the same value are silent. Attribute and access-right collections are produced by
' WrapperConverter from the DTO lists on each read. Edits made through the setters sit in the DTO
' and reach SaveParameterDefinition only when CommitChanges runs.
Imports RnD.Utilities
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods

Namespace Model
''' <summary>
''' The base class is given the full DTO type and the entity type RndvPr. InternalDTO, API,
''' InstanceAPI and NotifyPropertyChanged, used throughout below, are inherited from it rather than
''' declared here.
''' </summary>
Public Class ParameterDefinition
    Inherits CustomizationObject(Of RnD.BusinessLayer.Interfaces.Model.ParameterDefinitionFullDTO, RnD.Model.EF.RndvPr)
    Implements IParameterDefinition

    ''' <summary>
    ''' Keeps no state of its own: the DTO and the API are handed to the base constructor, and every
    ''' property below works on that same DTO through InternalDTO.
    ''' </summary>
    Public Sub New(aParameterDefinitionDTO As BusinessLayer.Interfaces.Model.ParameterDefinitionFullDTO, aApi As API.IAPI)
        MyBase.New(aParameterDefinitionDTO, aApi)
    End Sub

    ''' <summary>
    ''' Nullable, so callers must be ready for a definition whose DTO carries no ID.
    ''' </summary>
    Public ReadOnly Property ID As Decimal? Implements IParameterDefinition.ID
        Get
            Return Me.InternalDTO.ID
        End Get
    End Property

    ''' <summary>
    ''' Maps to the DTO field ObjectVersion, not to a field named Version.
    ''' </summary>
    Public ReadOnly Property Version As Decimal? Implements IParameterDefinition.Version
        Get
            Return Me.InternalDTO.ObjectVersion
        End Get
    End Property

    Public ReadOnly Property ShortDescription As String Implements IParameterDefinition.ShortDescription
        Get
            Return Me.InternalDTO.ShortDescription
        End Get
    End Property

    Public ReadOnly Property Status As Decimal? Implements IParameterDefinition.Status
        Get
            Return Me.InternalDTO.Status
        End Get
    End Property

    Public ReadOnly Property AllowModify As Common.Enums.AllowModify Implements IParameterDefinition.AllowModify
        Get
            Return Me.InternalDTO.AllowModify
        End Get
    End Property

    ''' <summary>
    ''' Reads the DTO field Active. It keeps the NullableBool type rather than being converted to
    ''' Boolean.
    ''' </summary>
    Public ReadOnly Property IsActive As Common.Enums.NullableBool Implements IParameterDefinition.IsActive
        Get
            Return Me.InternalDTO.Active
        End Get
    End Property

    Public ReadOnly Property LifeCycle As Decimal? Implements IParameterDefinition.LifeCycle
        Get
            Return Me.InternalDTO.LifeCycle
        End Get
    End Property

    Public ReadOnly Property LifeCycleVersion As Decimal? Implements IParameterDefinition.LifeCycleVersion
        Get
            Return Me.InternalDTO.LifeCycleVersion
        End Get
    End Property

    Public ReadOnly Property LifeCycleDescription As String Implements IParameterDefinition.LifeCycleDescription
        Get
            Return Me.InternalDTO.LifeCycleDescription
        End Get
    End Property

    ''' <summary>
    ''' Returns the same DTO field as LifeCycle, so the two properties always yield the same value.
    ''' </summary>
    Public ReadOnly Property LifeCycleID As Decimal? Implements IParameterDefinition.LifeCycleID
        Get
            Return Me.InternalDTO.LifeCycle
        End Get
    End Property

    Public ReadOnly Property AccessRight As Common.Enums.AccessRight Implements IParameterDefinition.AccessRight
        Get
            Return Me.InternalDTO.AccessRight
        End Get
    End Property

    Public Property AlarmOrder As String Implements IParameterDefinition.AlarmOrder
        Get
            Return Me.InternalDTO.AlarmOrder
        End Get
        Set(value As String)
            ' String.Compare with two arguments is culture-sensitive and case-sensitive. Assigning
            ' "abc" over "abc" returns 0, so nothing is written and no notification fires, while
            ' "ABC" over "abc" counts as a change. Nothing over Nothing compares equal, but ""
            ' over Nothing does not, so it is stored and notified. Every String setter in this
            ' class uses this same guard.
            If String.Compare(value, Me.InternalDTO.AlarmOrder) <> 0 Then
                Me.InternalDTO.AlarmOrder = value
                ' Called only after the DTO holds the new value, so a handler that reads the
                ' property back sees the update.
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property AllowAnyMethod As Common.Enums.NullableBool Implements IParameterDefinition.AllowAnyMethod
        Get
            Return Me.InternalDTO.AllowAnyMethod
        End Get
        Set(value As Common.Enums.NullableBool)
            ' IsEqualTo comes from the imported extension methods. The same guard serves the enum,
            ' Decimal and Decimal? setters below, keeping the notify-only-on-change rule uniform
            ' across types.
            If value.IsEqualTo(Me.InternalDTO.AllowAnyMethod) = False Then
                Me.InternalDTO.AllowAnyMethod = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property CalculationCustomFunction As String Implements IParameterDefinition.CalculationCustomFunction
        Get
            Return Me.InternalDTO.CalculationCustomFunction
        End Get
        Set(value As String)
            ' Held as plain text; the setter stores whatever string it is given and neither parses
            ' nor checks it.
            If String.Compare(value, Me.InternalDTO.CalculationCustomFunction) <> 0 Then
                Me.InternalDTO.CalculationCustomFunction = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property DefaultValue As String Implements IParameterDefinition.DefaultValue
        Get
            Return Me.InternalDTO.DefaultValue
        End Get
        Set(value As String)
            If String.Compare(value, Me.InternalDTO.DefaultValue) <> 0 Then
                Me.InternalDTO.DefaultValue = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property Delay As Decimal? Implements IParameterDefinition.Delay
        Get
            Return Me.InternalDTO.Delay
        End Get
        Set(value As Decimal?)
            ' Delay and DelayUnit are independent properties with separate change checks. Changing
            ' both raises two notifications, and nothing here keeps them consistent with each
            ' other.
            If value.IsEqualTo(Me.InternalDTO.Delay) = False Then
                Me.InternalDTO.Delay = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property DelayUnit As Common.Enums.DelayUnit Implements IParameterDefinition.DelayUnit
        Get
            Return Me.InternalDTO.DelayUnit
        End Get
        Set(value As Common.Enums.DelayUnit)
            If value.IsEqualTo(Me.InternalDTO.DelayUnit) = False Then
                Me.InternalDTO.DelayUnit = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property Description As String Implements IParameterDefinition.Description
        Get
            Return Me.InternalDTO.Description
        End Get
        Set(value As String)
            If String.Compare(value, Me.InternalDTO.Description) <> 0 Then
                Me.InternalDTO.Description = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property EffectiveFrom As DateTimeOffset? Implements IParameterDefinition.EffectiveFrom
        Get
            Return Me.InternalDTO.EffectiveFrom
        End Get
        Set(value As DateTimeOffset?)
            ' Object.Equals boxes both nullable values. A missing value boxes to Nothing, so
            ' Nothing against Nothing counts as equal. Two DateTimeOffset values are equal when
            ' they denote the same instant, so assigning 14:00 at offset +02:00 over a stored
            ' 12:00 at offset +00:00 writes nothing, and the stored offset stays as it was.
            If Object.Equals(value, Me.InternalDTO.EffectiveFrom) = False Then
                Me.InternalDTO.EffectiveFrom = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property EffectiveTill As DateTimeOffset? Implements IParameterDefinition.EffectiveTill
        Get
            Return Me.InternalDTO.EffectiveTill
        End Get
        Set(value As DateTimeOffset?)
            ' Uses the same instant-based equality as EffectiveFrom. This setter does not compare
            ' the new value against EffectiveFrom.
            If Object.Equals(value, Me.InternalDTO.EffectiveTill) = False Then
                Me.InternalDTO.EffectiveTill = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property Format As String Implements IParameterDefinition.Format
        Get
            Return Me.InternalDTO.Format
        End Get
        Set(value As String)
            If String.Compare(value, Me.InternalDTO.Format) <> 0 Then
                Me.InternalDTO.Format = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property InheritAttribute As Common.Enums.ThreeState Implements IParameterDefinition.InheritAttribute
        Get
            Return Me.InternalDTO.InheritAttribute
        End Get
        Set(value As Common.Enums.ThreeState)
            If value.IsEqualTo(Me.InternalDTO.InheritAttribute) = False Then
                Me.InternalDTO.InheritAttribute = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property IsTemplate As Common.Enums.NullableBool Implements IParameterDefinition.IsTemplate
        Get
            Return Me.InternalDTO.IsTemplate
        End Get
        Set(value As Common.Enums.NullableBool)
            If value.IsEqualTo(Me.InternalDTO.IsTemplate) = False Then
                Me.InternalDTO.IsTemplate = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property LogHistory As Common.Enums.NullableBool Implements IParameterDefinition.LogHistory
        Get
            Return Me.InternalDTO.LogHistory
        End Get
        Set(value As Common.Enums.NullableBool)
            If value.IsEqualTo(Me.InternalDTO.LogHistory) = False Then
                Me.InternalDTO.LogHistory = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Not nullable, unlike Delay and SampleLifeCycleID, so callers cannot clear it; they can only
    ''' replace it with another Decimal.
    ''' </summary>
    Public Property MinimumResults As Decimal Implements IParameterDefinition.MinimumResults
        Get
            Return Me.InternalDTO.MinimumResults
        End Get
        Set(value As Decimal)
            If value.IsEqualTo(Me.InternalDTO.MinimumResults) = False Then
                Me.InternalDTO.MinimumResults = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property SampleLifeCycleID As Decimal? Implements IParameterDefinition.SampleLifeCycleID
        Get
            Return Me.InternalDTO.SampleLifeCycleID
        End Get
        Set(value As Decimal?)
            ' The nullable guard lets a change between Nothing and a number count as a change,
            ' provided IsEqualTo treats Nothing and a value as different.
            If value.IsEqualTo(Me.InternalDTO.SampleLifeCycleID) = False Then
                Me.InternalDTO.SampleLifeCycleID = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property Sequence As Decimal Implements IParameterDefinition.Sequence
        Get
            Return Me.InternalDTO.Sequence
        End Get
        Set(value As Decimal)
            ' Like MinimumResults, a plain Decimal whose change check relies on the same IsEqualTo
            ' extension.
            If value.IsEqualTo(Me.InternalDTO.Sequence) = False Then
                Me.InternalDTO.Sequence = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The A, B and C sets each have Limit, Specs and Target properties. All nine are plain
    ''' strings, stored unparsed and guarded by the same String.Compare rule.
    ''' </summary>
    Public Property SetALimit As String Implements IParameterDefinition.SetALimit
        Get
            Return Me.InternalDTO.SetALimit
        End Get
        Set(value As String)
            If String.Compare(value, Me.InternalDTO.SetALimit) <> 0 Then
                Me.InternalDTO.SetALimit = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property SetASpecs As String Implements IParameterDefinition.SetASpecs
        Get
            Return Me.InternalDTO.SetASpecs
        End Get
        Set(value As String)
            If String.Compare(value, Me.InternalDTO.SetASpecs) <> 0 Then
                Me.InternalDTO.SetASpecs = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property SetATarget As String Implements IParameterDefinition.SetATarget
        Get
            Return Me.InternalDTO.SetATarget
        End Get
        Set(value As String)
            If String.Compare(value, Me.InternalDTO.SetATarget) <> 0 Then
                Me.InternalDTO.SetATarget = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property SetBLimit As String Implements IParameterDefinition.SetBLimit
        Get
            Return Me.InternalDTO.SetBLimit
        End Get
        Set(value As String)
            If String.Compare(value, Me.InternalDTO.SetBLimit) <> 0 Then
                Me.InternalDTO.SetBLimit = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property SetBSpecs As String Implements IParameterDefinition.SetBSpecs
        Get
            Return Me.InternalDTO.SetBSpecs
        End Get
        Set(value As String)
            If String.Compare(value, Me.InternalDTO.SetBSpecs) <> 0 Then
                Me.InternalDTO.SetBSpecs = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property SetBTarget As String Implements IParameterDefinition.SetBTarget
        Get
            Return Me.InternalDTO.SetBTarget
        End Get
        Set(value As String)
            If String.Compare(value, Me.InternalDTO.SetBTarget) <> 0 Then
                Me.InternalDTO.SetBTarget = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property SetCLimit As String Implements IParameterDefinition.SetCLimit
        Get
            Return Me.InternalDTO.SetCLimit
        End Get
        Set(value As String)
            If String.Compare(value, Me.InternalDTO.SetCLimit) <> 0 Then
                Me.InternalDTO.SetCLimit = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property SetCSpecs As String Implements IParameterDefinition.SetCSpecs
        Get
            Return Me.InternalDTO.SetCSpecs
        End Get
        Set(value As String)
            If String.Compare(value, Me.InternalDTO.SetCSpecs) <> 0 Then
                Me.InternalDTO.SetCSpecs = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property SetCTarget As String Implements IParameterDefinition.SetCTarget
        Get
            Return Me.InternalDTO.SetCTarget
        End Get
        Set(value As String)
            If String.Compare(value, Me.InternalDTO.SetCTarget) <> 0 Then
                Me.InternalDTO.SetCTarget = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored as text, like the set properties, with the same compare-then-notify guard.
    ''' </summary>
    Public Property StatusStyle1 As String Implements IParameterDefinition.StatusStyle1
        Get
            Return Me.InternalDTO.StatusStyle1
        End Get
        Set(value As String)
            If String.Compare(value, Me.InternalDTO.StatusStyle1) <> 0 Then
                Me.InternalDTO.StatusStyle1 = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property Unit As String Implements IParameterDefinition.Unit
        Get
            Return Me.InternalDTO.Unit
        End Get
        Set(value As String)
            ' Kept as free text; the setter does no lookup or conversion of the unit string.
            If String.Compare(value, Me.InternalDTO.Unit) <> 0 Then
                Me.InternalDTO.Unit = value
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' WrapperConverter is called on every read with the DTO's attribute list, the API and this
    ''' definition. RndvPrAu is passed as the type argument. The result is read-only, so callers
    ''' cannot add or remove attributes through this property.
    ''' </summary>
    Public ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute) Implements IParameterDefinition.Attributes
        Get
            Return WrapperConverter.GetAttributes(Of RnD.Model.EF.RndvPrAu)(Me.InternalDTO.Attributes, Me.API, Me)
        End Get
    End Property

    ''' <summary>
    ''' Built the same way as Attributes on every read, but without an entity type argument. The
    ''' wrappers receive this definition and the API alongside the DTO's access-right list.
    ''' </summary>
    Public ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight) Implements IParameterDefinition.AccessRights
        Get
            Return WrapperConverter.GetAccessRights(Me.InternalDTO.AccessRights, Me.API, Me)
        End Get
    End Property

    ''' <summary>
    ''' Friend, so only code inside this assembly can trigger a save. The whole wrapper is passed,
    ''' so the save sees every value the setters have already written into the DTO.
    ''' </summary>
    Friend Overrides Sub CommitChanges()
        Me.InstanceAPI.SaveParameterDefinition(Me)
    End Sub
End Class
End Namespace
