Imports RnD.API
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Model
    ''' <summary>
    ''' The attribute definition within the customer data layer
    ''' </summary>
    Public Class Attributedefinition
        Inherits CustomizationObject(Of AttributeDTO, RndvAu)
        Implements IAttributeDefinition

        ''' <summary>
        ''' Construct a new attribute
        ''' </summary>
        ''' <param name="aAttributeDTO">The data transfer object</param>
        ''' <param name="aApi">The extended through which the object was created</param>
        Public Sub New(aAttributeDTO As AttributeDTO, aApi As IAPI)
            MyBase.New(aAttributeDTO, aApi)

            ' Every property below reads and writes InternalDTO, so it must refer to aAttributeDTO
            ' before any property is used.
            InternalDTO = aAttributeDTO
        End Sub

        ''' <summary>
        ''' Get the unique id of the attribute definition
        ''' </summary>
        Public ReadOnly Property ID As Decimal? Implements IAttributeDefinition.ID
            Get
                Return InternalDTO.ID
            End Get
        End Property

        ''' <summary>
        ''' Get the short description of the attribute
        ''' </summary>
        Public ReadOnly Property ShortDescription As String Implements IAttributeDefinition.ShortDescription
            Get
                Return InternalDTO.ShortDescription
            End Get
        End Property

        ''' <summary>
        ''' Get the version of the attribute
        ''' </summary>
        Public ReadOnly Property AttributeVersion As Decimal? Implements IAttributeDefinition.AttributeVersion
            Get
                Return InternalDTO.ObjectVersion
            End Get
        End Property

        ''' <summary>
        ''' Get the combined status value of the attribute in the form {AttributeStatusID}.{LifecycleStatusID}
        ''' </summary>
        Public ReadOnly Property Status As Decimal? Implements IAttributeDefinition.Status
            Get
                Return InternalDTO.Status
            End Get
        End Property

        ''' <summary>
        ''' Get the combined status description of the attribute in the form "{LifeCycleDescription} ({AttributeStatusText})"
        ''' </summary>
        Public ReadOnly Property StatusDescription As String Implements IAttributeDefinition.StatusDescription
            Get
                Return InternalDTO.StatusDescription
            End Get
        End Property

        ''' <summary>
        ''' Get or set the style that indicates the colour of the status
        ''' displayed in the Everest client.
        ''' </summary>
        Public Property StatusStyle1 As String Implements IAttributeDefinition.StatusStyle1
            Get
                Return InternalDTO.StatusStyle1
            End Get
            Set(value As String)
                ' String.Compare is culture-sensitive and case-sensitive. "abc" replacing "ABC"
                ' counts as a change. Two Nothing values compare equal. Nothing and an empty
                ' string count as different, because Nothing sorts first.
                If String.Compare(value, InternalDTO.StatusStyle1) <> 0 Then
                    InternalDTO.StatusStyle1 = value
                    ' The notification is raised only after the DTO holds the new value, so a
                    ' listener reading the property sees it. Assigning the same text raises
                    ' nothing.
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Get or set the default value of the attribute
        ''' </summary>
        Public Property DefaultValue As String Implements IAttributeDefinition.DefaultValue
            Get
                Return InternalDTO.DefaultValue
            End Get
            Set(value As String)
                ' This uses the same rule as StatusStyle1: case differences and Nothing versus an
                ' empty string count as changes, while Nothing versus Nothing does not.
                If String.Compare(value, InternalDTO.DefaultValue) <> 0 Then
                    InternalDTO.DefaultValue = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Get the life-cycle description of the life-cycle definition of the attribute
        ''' </summary>
        Public ReadOnly Property LifeCycleDescription As String Implements IAttributeDefinition.LifeCycleDescription
            Get
                Return InternalDTO.LifeCycleDescription
            End Get
        End Property

        ''' <summary>
        ''' Get the life-cycle version within a life-cycle definition of the attribute
        ''' </summary>
        Public ReadOnly Property LifeCycleVersion As Decimal? Implements IAttributeDefinition.LifeCycleVersion
            Get
                Return InternalDTO.LifeCycleVersion
            End Get
        End Property

        ''' <summary>
        ''' Get the life-cycle definition id
        ''' </summary>
        Public ReadOnly Property LifeCycle As Decimal? Implements IAttributeDefinition.LifeCycle
            Get
                Return InternalDTO.LifeCycle
            End Get
        End Property

        ''' <summary>
        ''' Get the description of the attribute
        ''' </summary>
        Public Property Description As String Implements IAttributeDefinition.Description
            Get
                Return InternalDTO.Description
            End Get
            Set(value As String)
                ' This uses the same comparison as StatusStyle1, so assigning an identical
                ' description leaves the DTO untouched and raises no notification.
                If String.Compare(value, InternalDTO.Description) <> 0 Then
                    InternalDTO.Description = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Get or set the option whether the attribute is protected
        ''' </summary>
        Public Property IsProtected As Common.Enums.ThreeState Implements IAttributeDefinition.IsProtected
            Get
                Return InternalDTO.IsProtected
            End Get
            Set(value As Common.Enums.ThreeState)
                ' Enum values are compared numerically, so assigning the current state raises no
                ' notification.
                If value <> InternalDTO.IsProtected Then
                    InternalDTO.IsProtected = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Get whether the attribute is single-value
        ''' </summary>
        Public ReadOnly Property IsSingleValued As Common.Enums.NullableBool Implements IAttributeDefinition.IsSingleValued
            Get
                Return InternalDTO.IsSingleValued
            End Get
        End Property

        ''' <summary>
        ''' Get or set the option whether the attribute can be inherited
        ''' </summary>
        Public Property InheritAttributes As Common.Enums.ThreeState Implements IAttributeDefinition.InheritAttributes
            Get
                Return InternalDTO.InheritAttributes
            End Get
            Set(value As Common.Enums.ThreeState)
                ' As with IsProtected, only a different enum value reaches the DTO.
                If value <> InternalDTO.InheritAttributes Then
                    InternalDTO.InheritAttributes = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Get whether the attribute is active
        ''' </summary>
        Public ReadOnly Property IsActive As Common.Enums.NullableBool Implements IAttributeDefinition.IsActive
            Get
                Return InternalDTO.Active
            End Get
        End Property

        ''' <summary>
        ''' Get how the attribute can be modified by a user
        ''' </summary>
        Public ReadOnly Property AllowModify As Common.Enums.AllowModify Implements IAttributeDefinition.AllowModify
            Get
                Return InternalDTO.AllowModify
            End Get
        End Property

        ''' <summary>
        ''' Get or set the effective from date of the attribute
        ''' </summary>
        Public Property EffectiveFrom As DateTimeOffset? Implements IAttributeDefinition.EffectiveFrom
            Get
                Return InternalDTO.EffectiveFrom
            End Get
            Set(value As DateTimeOffset?)
                ' Nullable Equals treats two empty values as equal and does not throw when value
                ' is Nothing. DateTimeOffset equality compares the UTC instant, so 12:00 +01:00
                ' replacing 11:00 +00:00 is not a change. The old offset stays stored and nothing
                ' is raised.
                If Not value.Equals(InternalDTO.EffectiveFrom) Then
                    InternalDTO.EffectiveFrom = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Get or set the effective till date of the attribute
        ''' </summary>
        Public Property EffectiveTill As DateTimeOffset? Implements IAttributeDefinition.EffectiveTill
            Get
                Return InternalDTO.EffectiveTill
            End Get
            Set(value As DateTimeOffset?)
                ' This uses the same instant-based comparison as EffectiveFrom, so an assignment
                ' that changes only the offset is not stored.
                If Not value.Equals(InternalDTO.EffectiveTill) Then
                    InternalDTO.EffectiveTill = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Get or set whether changes to the attribute need to be logged
        ''' </summary>
        Public Property LogHistory As Common.Enums.NullableBool Implements IAttributeDefinition.LogHistory
            Get
                Return InternalDTO.LogHistory
            End Get
            Set(value As Common.Enums.NullableBool)
                ' Equals compares by value, so assigning the current setting raises no
                ' notification.
                If Not value.Equals(InternalDTO.LogHistory) Then
                    InternalDTO.LogHistory = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The current value of the attribute. This value is only used for single-valued attributes.
        ''' </summary>
        Public Property Value As String Implements IAttributeDefinition.Value
            Get
                Return InternalDTO.Value
            End Get
            Set(value As String)
                ' This setter does not check IsSingleValued. On a multi-valued attribute it still
                ' updates the DTO and raises a notification.
                If String.Compare(value, InternalDTO.Value) <> 0 Then
                    InternalDTO.Value = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Get whether a comment needs to be entered when changes are applied
        ''' to the attribute
        ''' </summary>
        Public ReadOnly Property CommentRequired As Common.Enums.NullableBool Implements IAttributeDefinition.CommentRequired
            Get
                Return InternalDTO.CommentRequired
            End Get
        End Property

        ''' <summary>
        ''' Get whether a value list is applicable to the attribute
        ''' </summary>
        Public ReadOnly Property ValueList As IReadOnlyCollection(Of Object) Implements IAttributeDefinition.ValueList
            Get
                Return InternalDTO.ValueList
            End Get
        End Property

        ''' <summary>
        ''' Commit any modifications in the data transfer object
        ''' to the database
        ''' </summary>
        Friend Overrides Sub CommitChanges()
            ' The whole object is passed, so everything the DTO currently holds is saved, not only
            ' properties that raised notifications. Because the method is Friend, only code in
            ' this assembly can trigger the save.
            InstanceAPI.SaveAttributeDefinition(Me)
        End Sub

    End Class

End Namespace
