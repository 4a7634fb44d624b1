' Wraps one method-definition data object behind IMethodDefinition so callers read and edit it
' through typed properties instead of touching the object directly. Most getters read InternalDTO.
' LifeCycleDescription, LifeCycleID and IsActive read InitialInternalDTO instead. Every setter
' first compares the incoming value with the stored one, and only a real difference is written and
' reported through NotifyPropertyChanged. Attribute and access-right collections are built through
' Utilities.WrapperConverter whenever they are read. CommitChanges passes the whole object to
' InstanceAPI.SaveMethodDefinition, so properties must be set before that call to be saved.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums


Namespace Model
    ''' <summary>
    ''' The base class is closed over the full DTO type and the EF.RndvMt entity type, and it
    ''' supplies InternalDTO, InitialInternalDTO, API, InstanceAPI and NotifyPropertyChanged, which
    ''' every member here relies on.
    ''' </summary>
    Public Class MethodDefinition
        Inherits CustomizationObject(Of MethodDefinitionFullDTO, EF.RndvMt)
        Implements IMethodDefinition

        ''' <summary>
        ''' Holds no state of its own; the DTO and API reference go straight to the base
        ''' constructor, so everything the properties return depends on the DTO given here.
        ''' </summary>
        Public Sub New(aMethodDefinitionDTO As MethodDefinitionFullDTO, aApi As API.IAPI)
            MyBase.New(aMethodDefinitionDTO, aApi)
        End Sub


        ''' <summary>
        ''' Nullable because it mirrors ObjectId on the DTO as is; no default is substituted when
        ''' the DTO has none.
        ''' </summary>
        Public ReadOnly Property ID As Decimal? Implements IMethodDefinition.ID
            Get
                Return InternalDTO.ObjectId
            End Get
        End Property


        Public ReadOnly Property ShortDescription As String Implements IMethodDefinition.ShortDescription
            Get
                Return InternalDTO.ShortDescription
            End Get
        End Property

        ''' <summary>
        ''' Taken from ObjectVersion, so it follows InternalDTO rather than the initial snapshot
        ''' used by the lifecycle description below.
        ''' </summary>
        Public ReadOnly Property Version As Decimal? Implements IMethodDefinition.Version
            Get
                Return InternalDTO.ObjectVersion
            End Get
        End Property

        ''' <summary>
        ''' Reads InitialInternalDTO, not InternalDTO, so this value can differ from the LifeCycle
        ''' property further down when the two DTO instances hold different lifecycle values.
        ''' </summary>
        Public ReadOnly Property LifeCycleDescription As String Implements IMethodDefinition.LifeCycleDescription
            Get
                Return InitialInternalDTO.LifeCycleDescription
            End Get
        End Property

        ''' <summary>
        ''' Same source as LifeCycleDescription; LifeCycle at the bottom of this group reads the
        ''' same kind of field from InternalDTO instead, and callers should pick the one matching
        ''' the snapshot they want.
        ''' </summary>
        Public ReadOnly Property LifeCycleID As Decimal? Implements IMethodDefinition.LifeCycleID
            Get
                Return InitialInternalDTO.LifeCycle
            End Get
        End Property

        Public ReadOnly Property AllowModify As AllowModify Implements IMethodDefinition.AllowModify
            Get
                ' DirectCast needs InternalDTO to be a HasComputedAllowModify at run time;
                ' otherwise this getter throws InvalidCastException instead of returning a
                ' default.
                Return DirectCast(InternalDTO, HasComputedAllowModify).AllowModify
            End Get
        End Property

        Public ReadOnly Property IsActive As NullableBool Implements IMethodDefinition.IsActive
            Get
                ' Like the lifecycle ID, taken from InitialInternalDTO, so it reports the Active
                ' flag held there, not one held on InternalDTO.
                Return InitialInternalDTO.Active
            End Get
        End Property

        Public ReadOnly Property LifeCycle As Decimal? Implements IMethodDefinition.LifeCycle
            Get
                Return InternalDTO.LifeCycle
            End Get
        End Property

        Public ReadOnly Property LifeCycleVersion As Decimal? Implements IMethodDefinition.LifeCycleVersion
            Get
                Return InternalDTO.LifeCycleVersion
            End Get
        End Property

        Public ReadOnly Property Status As Decimal? Implements IMethodDefinition.Status
            Get
                Return InternalDTO.Status
            End Get
        End Property

        Public ReadOnly Property AccessRight As Common.Enums.AccessRight Implements IMethodDefinition.AccessRight
            Get
                Return InternalDTO.AccessRight
            End Get
        End Property

        ''' <summary>
        ''' Settable properties below share one pattern: compare with IsEqualTo, write only on a
        ''' difference, then raise a change notification. For example, assigning the value
        ''' AutoCreateCells already holds writes nothing and raises no event.
        ''' </summary>
        Public Property AutoCreateCells As NullableBool Implements IMethodDefinition.AutoCreateCells
            Get
                Return InternalDTO.AutoCreateCells
            End Get
            Set(value As NullableBool)
                ' The guard keeps repeated assignments of an unchanged value from producing
                ' notifications that listeners would treat as edits.
                If Not value.IsEqualTo(InternalDTO.AutoCreateCells) Then
                    InternalDTO.AutoCreateCells = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property AutoRecalculate As NullableBool Implements IMethodDefinition.AutoRecalculate
            Get
                Return InternalDTO.AutoRecalculate
            End Get
            Set(value As NullableBool)
                If Not value.IsEqualTo(InternalDTO.AutoRecalculate) Then
                    InternalDTO.AutoRecalculate = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property ConfirmComplete As NullableBool Implements IMethodDefinition.ConfirmComplete
            Get
                Return InternalDTO.ConfirmComplete
            End Get
            Set(value As NullableBool)
                If Not value.IsEqualTo(InternalDTO.ConfirmComplete) Then
                    InternalDTO.ConfirmComplete = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property Description As String Implements IMethodDefinition.Description
            Get
                Return InternalDTO.Description
            End Get
            Set(value As String)
                ' String properties use the same IsEqualTo extension as the NullableBool and
                ' Decimal? properties, so how null and empty strings compare is decided by that
                ' extension.
                If Not value.IsEqualTo(InternalDTO.Description) Then
                    InternalDTO.Description = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property EffectiveFrom As DateTimeOffset? Implements IMethodDefinition.EffectiveFrom
            Get
                Return InternalDTO.EffectiveFrom
            End Get
            Set(value As DateTimeOffset?)
                ' Object.Equals is used here instead of IsEqualTo. Two Nothing values count as
                ' equal. Two set values compare through DateTimeOffset.Equals, which compares the
                ' UTC instant, so 10:00+02:00 replacing 08:00+00:00 is treated as no change, and
                ' the stored offset stays as it was.
                If Not Object.Equals(value, InternalDTO.EffectiveFrom) Then
                    InternalDTO.EffectiveFrom = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property EffectiveTill As DateTimeOffset? Implements IMethodDefinition.EffectiveTill
            Get
                Return InternalDTO.EffectiveTill
            End Get
            Set(value As DateTimeOffset?)
                ' Same instant-based comparison as EffectiveFrom, so changing only the offset of
                ' an equal moment is neither stored nor reported.
                If Not Object.Equals(value, InternalDTO.EffectiveTill) Then
                    InternalDTO.EffectiveTill = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property Executor As Decimal? Implements IMethodDefinition.Executor
            Get
                Return InternalDTO.Executor
            End Get
            Set(value As Decimal?)
                If Not value.IsEqualTo(InternalDTO.Executor) Then
                    InternalDTO.Executor = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property Format As String Implements IMethodDefinition.Format
            Get
                Return InternalDTO.Format
            End Get
            Set(value As String)
                If Not value.IsEqualTo(InternalDTO.Format) Then
                    InternalDTO.Format = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' ThreeState goes through the same IsEqualTo guard as the other enum-like values, so
        ''' writing the value already held has no effect.
        ''' </summary>
        Public Property InheritAttribute As ThreeState Implements IMethodDefinition.InheritAttribute
            Get
                Return InternalDTO.InheritAttribute
            End Get
            Set(value As ThreeState)
                If Not value.IsEqualTo(InternalDTO.InheritAttribute) Then
                    InternalDTO.InheritAttribute = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property IsCurrent As NullableBool Implements IMethodDefinition.IsCurrent
            Get
                Return InternalDTO.IsCurrent
            End Get
            Set(value As NullableBool)
                If Not value.IsEqualTo(InternalDTO.IsCurrent) Then
                    InternalDTO.IsCurrent = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property IsTemplate As NullableBool Implements IMethodDefinition.IsTemplate
            Get
                Return InternalDTO.IsTemplate
            End Get
            Set(value As NullableBool)
                If Not value.IsEqualTo(InternalDTO.IsTemplate) Then
                    InternalDTO.IsTemplate = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property LogHistory As NullableBool Implements IMethodDefinition.LogHistory
            Get
                Return InternalDTO.LogHistory
            End Get
            Set(value As NullableBool)
                If Not value.IsEqualTo(InternalDTO.LogHistory) Then
                    InternalDTO.LogHistory = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property ResultEditable As NullableBool Implements IMethodDefinition.ResultEditable
            Get
                Return InternalDTO.ResultEditable
            End Get
            Set(value As NullableBool)
                If Not value.IsEqualTo(InternalDTO.ResultEditable) Then
                    InternalDTO.ResultEditable = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The name is kept exactly as the interface and DTO spell it, and renaming it here alone
        ''' would break the Implements clause.
        ''' </summary>
        Public Property SampleLifyCycleId As Decimal? Implements IMethodDefinition.SampleLifyCycleId
            Get
                Return InternalDTO.SampleLifyCycleId
            End Get
            Set(value As Decimal?)
                If Not value.IsEqualTo(InternalDTO.SampleLifyCycleId) Then
                    InternalDTO.SampleLifyCycleId = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property Sequence As Decimal? Implements IMethodDefinition.Sequence
            Get
                Return InternalDTO.Sequence
            End Get
            Set(value As Decimal?)
                ' Sequence is stored as given; no range or uniqueness check happens before the
                ' write.
                If Not value.IsEqualTo(InternalDTO.Sequence) Then
                    InternalDTO.Sequence = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property StatusStyle1 As String Implements IMethodDefinition.StatusStyle1
            Get
                Return InternalDTO.StatusStyle1
            End Get
            Set(value As String)
                If Not value.IsEqualTo(InternalDTO.StatusStyle1) Then
                    InternalDTO.StatusStyle1 = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property Unit As String Implements IMethodDefinition.Unit
            Get
                Return InternalDTO.Unit
            End Get
            Set(value As String)
                If Not value.IsEqualTo(InternalDTO.Unit) Then
                    InternalDTO.Unit = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property


        ''' <summary>
        ''' Built on every read by passing the DTO's attribute list, the API and this object as
        ''' owner to WrapperConverter, typed with EF.RndvMtAu. The result is not stored in this
        ''' class, so any caching is up to the converter.
        ''' </summary>
        Public ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute) Implements IMethodDefinition.Attributes
            Get
                Return Utilities.WrapperConverter.GetAttributes(Of EF.RndvMtAu)(InternalDTO.Attributes, API, Me)
            End Get
        End Property

        Public ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight) Implements IMethodDefinition.AccessRights
            Get
                ' Built the same way as Attributes from the DTO's access-right list, with this
                ' object passed in as owner.
                Return Utilities.WrapperConverter.GetAccessRights(InternalDTO.AccessRights, API, Me)
            End Get
        End Property


        Public ReadOnly Property MethodCells As IEnumerable(Of IMethodCell) Implements IMethodDefinition.MethodCells
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Friend and overriding, so it is reached from inside the assembly, normally through the
        ''' base class. It saves the current state of this object through InstanceAPI, not through
        ''' the API property used by the collection getters.
        ''' </summary>
        Friend Overrides Sub CommitChanges()
            InstanceAPI.SaveMethodDefinition(Me)
        End Sub
    End Class
End Namespace
