' Wraps an attribute DTO so that its fields can be read through IAttribute, with Value as the only
' writable field. Setting Value stores the entered text as OriginalValue and, when the DTO carries
' a Format, stores a formatted string built by the API's ValueFormatter. It then reports the
' change through ValueChanged and NotifyPropertyChanged. The data-layer entity is found lazily
' from the context using a key shaped by the parent instance's runtime type, and is then cached.
' Translation reads and writes, and commits, go through that entity or through InstanceAPI. The
' parent must be set at construction, because without it Entity stays Nothing.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.API

Namespace Model

    ''' <summary>
    ''' Represents a customizable Attribute
    ''' </summary>
    Partial Public Class Attribute(Of TAttributeEntityType As {Class, IEntity, IHasLanguageEntity})
        Inherits CustomizationObjectWithChangeTracking(Of BusinessLayer.Interfaces.Model.AttributeDTO, TAttributeEntityType)
        Implements IAttribute

        ''' <summary>
        ''' Store the property name for change tracking
        ''' </summary>
        Shared mValuePropertyName As String = Common.Utils.GetPropertyName(Of IAttribute, String)(Function(x) x.Value)

        ''' <summary>
        ''' Cached data entity
        ''' </summary>
        Private mEntity As TAttributeEntityType = Nothing

        ''' <summary>
        ''' Instance this attribute belongs to
        ''' </summary>
        Private _mParentInstance As IStandardCustomizationObject

        ''' <summary>
        ''' Creates a new Attribute for the given parent instance
        ''' </summary>
        Public Sub New(aAttributeDTO As BusinessLayer.Interfaces.Model.AttributeDTO, aApi As IAPI, aParentInstance As IStandardCustomizationObject)
            ' The base constructor receives the DTO and API first, so the inherited Context, API
            ' and InstanceAPI members that later code relies on are set up by the base class.
            MyBase.New(aAttributeDTO, aApi)
            ' The parent is kept only here and never reassigned; Entity uses its runtime type to
            ' choose the lookup key, and returns Nothing while it is Nothing.
            _mParentInstance = aParentInstance
            ' Every getter below reads straight from InternalDTO, and the Value setter writes into
            ' it, so this DTO is the single source of the attribute's state.
            InternalDTO = aAttributeDTO
        End Sub

        ''' <summary>
        ''' Parent Id
        ''' </summary>
        Public ReadOnly Property ParentId As Decimal? Implements IAttribute.ParentId
            Get
                Return InternalDTO.ParentId
            End Get
        End Property

        ''' <summary>
        ''' Parent Node
        ''' </summary>
        Public ReadOnly Property ParentNode As Decimal Implements IAttribute.ParentNode
            Get
                Return InternalDTO.ParentNode
            End Get
        End Property

        ''' <summary>
        ''' Parent Version
        ''' </summary>
        Public ReadOnly Property ParentVersion As Decimal? Implements IAttribute.ParentVersion
            Get
                Return InternalDTO.ParentVersion
            End Get
        End Property

        ''' <summary>
        ''' Secondary Parent Id
        ''' </summary>
        Public ReadOnly Property SecondaryParentId As Decimal? Implements IAttribute.SecondaryParentId
            Get
                Return InternalDTO.SecondaryParentId
            End Get
        End Property

        ''' <summary>
        ''' Secondary Parent Version
        ''' </summary>
        Public ReadOnly Property SecondaryParentVersion As Decimal? Implements IAttribute.SecondaryParentVersion
            Get
                Return InternalDTO.SecondaryParentVersion
            End Get
        End Property

        ''' <summary>
        ''' Attribute Id
        ''' </summary>
        Public ReadOnly Property ID As Decimal? Implements IAttribute.ID
            Get
                Return InternalDTO.ID
            End Get
        End Property

        ''' <summary>
        ''' Instance this attribute belongs to
        ''' </summary>
        Public ReadOnly Property ParentInstance As IStandardCustomizationObject Implements IAttribute.ParentInstance
            Get
                Return _mParentInstance
            End Get
        End Property

        ''' <summary>
        ''' Attribute Version
        ''' </summary>
        Public ReadOnly Property AttributeVersion As Decimal? Implements IAttribute.AttributeVersion
            Get
                ' The version is read from the DTO's ObjectVersion field; the DTO has no field
                ' named AttributeVersion.
                Return InternalDTO.ObjectVersion
            End Get
        End Property

        ''' <summary>
        ''' Sequence
        ''' </summary>
        Public ReadOnly Property Sequence As Decimal? Implements IAttribute.Sequence
            Get
                Return InternalDTO.Sequence
            End Get
        End Property

        ''' <summary>
        ''' Secondary Parent Sequence
        ''' </summary>
        Public ReadOnly Property SecondaryParentSequence As Decimal? Implements IAttribute.SecondaryParentSequence
            Get
                Return InternalDTO.SecondaryParentSequence
            End Get
        End Property

        ''' <summary>
        ''' Status
        ''' </summary>
        Public ReadOnly Property Status As Decimal? Implements IAttribute.Status
            Get
                Return InternalDTO.Status
            End Get
        End Property

        ''' <summary>
        ''' Status Description
        ''' </summary>
        Public ReadOnly Property StatusDescription As String Implements IAttribute.StatusDescription
            Get
                Return InternalDTO.StatusDescription
            End Get
        End Property

        ''' <summary>
        ''' Status Style
        ''' </summary>
        Public ReadOnly Property StatusStyle1 As String Implements IAttribute.StatusStyle1
            Get
                Return InternalDTO.StatusStyle1
            End Get
        End Property

        ''' <summary>
        ''' Default Value
        ''' </summary>
        Public ReadOnly Property DefaultValue As String Implements IAttribute.DefaultValue
            Get
                Return InternalDTO.DefaultValue
            End Get
        End Property

        ''' <summary>
        ''' Life Cycle Description
        ''' </summary>
        Public ReadOnly Property LifeCycleDescription As String Implements IAttribute.LifeCycleDescription
            Get
                Return InternalDTO.LifeCycleDescription
            End Get
        End Property

        ''' <summary>
        ''' Context
        ''' </summary>
        Public ReadOnly Property Context As Decimal Implements IAttribute.Context
            Get
                Return InternalDTO.Context
            End Get
        End Property

        ''' <summary>
        ''' Context Key 1
        ''' </summary>
        Public ReadOnly Property ContextKey1 As String Implements IAttribute.ContextKey1
            Get
                ' The five context keys map onto the DTO's upper-case CONTEXT_KEY1 to CONTEXT_KEY5
                ' fields, one to one.
                Return InternalDTO.CONTEXT_KEY1
            End Get
        End Property

        ''' <summary>
        ''' Context Key 2
        ''' </summary>
        Public ReadOnly Property ContextKey2 As String Implements IAttribute.ContextKey2
            Get
                Return InternalDTO.CONTEXT_KEY2
            End Get
        End Property

        ''' <summary>
        ''' Context Key 3
        ''' </summary>
        Public ReadOnly Property ContextKey3 As String Implements IAttribute.ContextKey3
            Get
                Return InternalDTO.CONTEXT_KEY3
            End Get
        End Property

        ''' <summary>
        ''' Context Key 4
        ''' </summary>
        Public ReadOnly Property ContextKey4 As String Implements IAttribute.ContextKey4
            Get
                Return InternalDTO.CONTEXT_KEY4
            End Get
        End Property

        ''' <summary>
        ''' Context Key 5
        ''' </summary>
        Public ReadOnly Property ContextKey5 As String Implements IAttribute.ContextKey5
            Get
                Return InternalDTO.CONTEXT_KEY5
            End Get
        End Property

        ''' <summary>
        ''' Life Cycle
        ''' </summary>
        Public ReadOnly Property LifeCycle As Decimal? Implements IAttribute.LifeCycle
            Get
                Return InternalDTO.LifeCycle
            End Get
        End Property

        ''' <summary>
        ''' Life Cycle Version
        ''' </summary>
        Public ReadOnly Property LifeCycleVersion As Decimal? Implements IAttribute.LifeCycleVersion
            Get
                Return InternalDTO.LifeCycleVersion
            End Get
        End Property

        ''' <summary>
        ''' Description
        ''' </summary>
        Public ReadOnly Property Description As String Implements IAttribute.Description
            Get
                Return InternalDTO.Description
            End Get
        End Property

        ''' <summary>
        ''' Short Description
        ''' </summary>
        Public ReadOnly Property ShortDescription As String Implements IAttribute.ShortDescription
            Get
                Return InternalDTO.ShortDescription
            End Get
        End Property

        ''' <summary>
        ''' Is Protected
        ''' </summary>
        Public ReadOnly Property IsProtected As Common.Enums.ThreeState Implements IAttribute.IsProtected
            Get
                Return InternalDTO.IsProtected
            End Get
        End Property

        ''' <summary>
        ''' Inherit Attributes
        ''' </summary>
        Public ReadOnly Property InheritAttributes As Common.Enums.ThreeState Implements IAttribute.InheritAttributes
            Get
                Return InternalDTO.InheritAttributes
            End Get
        End Property

        ''' <summary>
        ''' Is Active
        ''' </summary>
        Public ReadOnly Property IsActive As Common.Enums.NullableBool Implements IAttribute.IsActive
            Get
                ' The Active field of the DTO is exposed as a NullableBool under the name
                ' IsActive.
                Return InternalDTO.Active
            End Get
        End Property

        ''' <summary>
        ''' Allow Modify
        ''' </summary>
        Public ReadOnly Property AllowModify As Common.Enums.AllowModify Implements IAttribute.AllowModify
            Get
                Return InternalDTO.AllowModify
            End Get
        End Property

        ''' <summary>
        ''' Effective From
        ''' </summary>
        Public ReadOnly Property EffectiveFrom As DateTimeOffset? Implements IAttribute.EffectiveFrom
            Get
                Return InternalDTO.EffectiveFrom
            End Get
        End Property

        ''' <summary>
        ''' Effective Till
        ''' </summary>
        Public ReadOnly Property EffectiveTill As DateTimeOffset? Implements IAttribute.EffectiveTill
            Get
                Return InternalDTO.EffectiveTill
            End Get
        End Property

        ''' <summary>
        ''' Log History
        ''' </summary>
        Public ReadOnly Property LogHistory As Common.Enums.NullableBool Implements IAttribute.LogHistory
            Get
                Return InternalDTO.LogHistory
            End Get
        End Property

        ''' <summary>
        ''' Formatted value; setting it stores the raw value and formats it
        ''' </summary>
        Public Property Value As String Implements IAttribute.Value
            Get
                Return InternalDTO.Value
            End Get
            Set(value As String)
                ' The entry is compared with the current formatted Value, not with RawValue.
                ' Re-entering "1.5" when Value already reads "1.50" is therefore processed again.
                ' Assigning Nothing while Value is Nothing is skipped, because String.Compare
                ' treats two Nothings as equal.
                If String.Compare(value, Me.Value) <> 0 Then
                    ' The entered text is saved before any formatting, so RawValue returns exactly
                    ' what was entered; only the numeric "L" branch below clears it again.
                    InternalDTO.OriginalValue = value
                    ' Formatting applies only when the DTO has a non-empty Format and the entry is
                    ' not Nothing. Otherwise the else branch stores the entry as it is.
                    If Not String.IsNullOrEmpty(InternalDTO.Format) AndAlso value IsNot Nothing Then
                        Dim lDecimalValue As Decimal = 0
                        ' The numeric path needs all three checks to pass: the text is not the
                        ' literal "NaN", IsNumeric accepts it, and Decimal.TryParse succeeds with
                        ' NumberStyles.Number in the shared custom culture. Any text that fails a
                        ' check, "NaN" included, takes the text path further down.
                        If Not value.Equals("NaN") AndAlso IsNumeric(value) AndAlso Decimal.TryParse(value, Globalization.NumberStyles.Number, BusinessLayer.EF.Constants.CustomConstants.Culture, lDecimalValue) Then
                            ' Formats beginning with "L" are not applied to numeric entries. In
                            ' that case Value keeps its previous text and only OriginalValue is
                            ' cleared.
                            If Not InternalDTO.Format.StartsWith("L") Then
                                ' The decimal is parsed again with Convert.ToDecimal in the same
                                ' culture, which replaces the TryParse result. For example, an
                                ' entry of "12.5" becomes 12.5 here before it is formatted.
                                lDecimalValue = Convert.ToDecimal(value, BusinessLayer.EF.Constants.CustomConstants.Culture)
                                ' Numeric entries reach the formatter as the decimal argument with
                                ' an empty string argument, and the StringValue of the result
                                ' becomes the new Value.
                                InternalDTO.Value = Me.API.ValueFormatter.FormatResult(lDecimalValue, "", InternalDTO.Format).StringValue
                            Else
                                ' After this, RawValue returns Nothing while Value still shows the
                                ' earlier formatted text. ValueChanged below is still called with
                                ' the entry.
                                InternalDTO.OriginalValue = Nothing
                            End If
                        Else
                            ' Non-numeric text goes to the formatter as the string argument with
                            ' Nothing in the decimal slot, so the same Format is applied to text.
                            InternalDTO.Value = Me.API.ValueFormatter.FormatResult(Nothing, value, InternalDTO.Format).StringValue
                        End If
                    Else
                        ' With no format, or with Nothing, the entry is stored as Value unformatted.
                        ' RawValue still keeps whatever was entered here, including Nothing.
                        InternalDTO.Value = value
                    End If
                    ' Change tracking receives the entered value rather than the formatted Value,
                    ' under the property name computed once in the shared field.
                    ValueChanged(mValuePropertyName, value)
                    ' This is raised only after the DTO has been updated, so a listener that reads
                    ' Value or RawValue sees the new state.
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Raw (unformatted) value
        ''' </summary>
        Public ReadOnly Property RawValue As String Implements IAttribute.RawValue
            Get
                ' This reads the OriginalValue kept by the Value setter; it is Nothing after a
                ' numeric entry under an "L" format.
                Return InternalDTO.OriginalValue
            End Get
        End Property

        ''' <summary>
        ''' List of possible values
        ''' </summary>
        Public ReadOnly Property ValueList As IReadOnlyCollection(Of Object) Implements IAttribute.ValueList
            Get
                ' The list of allowed values is passed through from the DTO as it is; nothing in
                ' this class checks Value against it.
                Return InternalDTO.ValueList
            End Get
        End Property

        ''' <summary>
        ''' Data Entity (being able to access data layer)
        ''' </summary>
        Friend Overrides ReadOnly Property Entity As TAttributeEntityType
            Get
                ' The lookup runs only while nothing is cached and a parent exists. A lookup that
                ' returns Nothing is not cached, so the next access tries again.
                If mEntity Is Nothing AndAlso ParentInstance IsNot Nothing Then

                    ' Select Case compares the exact runtime type with each GetType, so a subclass
                    ' of a listed type matches no case and the entity stays Nothing.
                    Select Case ParentInstance.GetType
                        Case GetType(Model.Sample), GetType(Model.Request), GetType(Model.Document), GetType(Model.Worksheet), GetType(Workspace)
                            ' Samples, requests, documents, worksheets and workspaces are keyed by
                            ' the attribute's own ParentId, ID and Sequence.
                            mEntity = MyBase.Context.Set(Of TAttributeEntityType).FindFast(MyBase.Context, InternalDTO.ParentId, InternalDTO.ID, InternalDTO.Sequence)

                        Case GetType(Model.ParameterGroup)
                            ' For a parameter group, the first key parts come from the parent's
                            ' DTO (sample, group and group node), and the attribute's ParentId is
                            ' not used.
                            Dim lParameterGroup As BusinessLayer.Interfaces.Model.ParameterGroupFullDTO = CType(ParentInstance, ParameterGroup).InternalDTO
                            mEntity = MyBase.Context.Set(Of TAttributeEntityType).FindFast(MyBase.Context, lParameterGroup.SampleId, lParameterGroup.ParameterGroup, lParameterGroup.ParameterGroupNode, InternalDTO.ID, InternalDTO.Sequence)

                        Case GetType(Model.Parameter)
                            Dim lParameter As BusinessLayer.Interfaces.Model.ParameterFullDTO = CType(ParentInstance, Parameter).InternalDTO
                            ' Parameters extend the parameter-group key with Parameter and
                            ' ParameterNode, giving seven key parts including the attribute ID and
                            ' Sequence.
                            mEntity = MyBase.Context.Set(Of TAttributeEntityType).FindFast(MyBase.Context, lParameter.SampleId, lParameter.ParameterGroup, lParameter.ParameterGroupNode, lParameter.Parameter, lParameter.ParameterNode, InternalDTO.ID, InternalDTO.Sequence)

                        Case GetType(Model.Method)
                            Dim lMethod As BusinessLayer.Interfaces.Model.MethodFullDTO = CType(ParentInstance, Method).InternalDTO
                            ' Methods extend the parameter key further with the method's ID and
                            ' MethodNode, giving nine key parts in total.
                            mEntity = MyBase.Context.Set(Of TAttributeEntityType).FindFast(MyBase.Context, lMethod.SampleId, lMethod.ParameterGroup, lMethod.ParameterGroupNode, lMethod.Parameter, lMethod.ParameterNode, lMethod.ID, lMethod.MethodNode, InternalDTO.ID, InternalDTO.Sequence)

                        Case GetType(Equipment), GetType(Model.InfoProfile), GetType(Model.MethodDefinition), GetType(Model.ParameterDefinition), GetType(Model.ParameterProfile)
                            ' Equipment and the definition or profile types are versioned, so
                            ' ParentVersion sits between ParentId and the attribute ID in the key.
                            mEntity = MyBase.Context.Set(Of TAttributeEntityType).FindFast(MyBase.Context, InternalDTO.ParentId, InternalDTO.ParentVersion, InternalDTO.ID, InternalDTO.Sequence)

                        Case GetType(Model.User)
                            ' Users use the same three-part key as the first case.
                            mEntity = MyBase.Context.Set(Of TAttributeEntityType).FindFast(MyBase.Context, InternalDTO.ParentId, InternalDTO.ID, InternalDTO.Sequence)

                    End Select
                End If
                ' Callers can receive Nothing here, either when there is no parent or when the
                ' parent's type matches no case.
                Return mEntity
            End Get
        End Property


        ''' <summary>
        ''' Property for data layer synchronization -> if true, all modification will be communicated immidietly to data layer
        ''' </summary>
        Public Property DataLayerSyncronizationEnabled As Boolean = True

#Region "Translations"

        ''' <summary>
        ''' Gets all Translations
        ''' </summary>
        Friend Function GetAllTranslations() As IEnumerable(Of ITranslation) Implements Global.RnD.Model.BaseTypes.ICustomizationObjectWithTranslations.GetAllTranslations
            ' Translations are read for the current Entity, so they belong to the record that the
            ' parent-type lookup above resolves.
            Dim lTranslations As List(Of BusinessLayer.Interfaces.Model.TranslationDTO) = InstanceAPI.BusinessObjectFactory.MultiLanguage.GetTranslations(Entity)

            ' Each translation's LocalizedProperties is renamed in place from entity names to
            ' customization property names. SaveTranslations reverses this renaming before
            ' writing.
            For Each lTranslation In lTranslations
                AdaptToCustomizationPropertyNames(lTranslation.LocalizedProperties)
            Next

            Return lTranslations
        End Function

        ''' <summary>
        ''' Gets the translation instance with the given LanguageId. Use this method only for retrieve translation entity for given Language
        ''' </summary>
        ''' <param name="aLanguageId">LanguageID of translation</param>
        ''' <returns>An instance for a Translation with the given LanguageID</returns>
        Friend Overrides Function GetTranslationInstance(ByVal aLanguageId As Integer) As ITranslation Implements Global.RnD.Model.BaseTypes.ICustomizationObjectWithTranslations.GetTranslationInstance
            ' No attribute-specific handling is added; the call is passed to the base
            ' implementation only so that it can satisfy the translations interface.
            Return MyBase.GetTranslationInstance(aLanguageId)
        End Function

        ''' <summary>
        ''' Saves the collection of translation entites
        ''' </summary>
        Friend Sub SaveTranslations(aTranslations As List(Of ITranslation)) Implements Global.RnD.Model.BaseTypes.ICustomizationObjectWithTranslations.SaveTranslations

            ' The caller's translation objects are changed in place, so after this call their
            ' LocalizedProperties carry entity property names.
            For Each lTranslation In aTranslations
                AdaptToEntityPropertyNames(lTranslation.LocalizedProperties)
            Next

            ' The renamed translations are written against the same Entity that GetAllTranslations
            ' reads from.
            InstanceAPI.BusinessObjectFactory.MultiLanguage.UpdateTranslations(Entity, aTranslations)

        End Sub

#End Region

        ''' <summary>
        ''' Commits any changes to the data layer for this instance
        ''' </summary>
        Friend Overrides Sub CommitChanges()

            ' The whole save of this attribute is handed to InstanceAPI, with this instance passed
            ' as the source of the data to persist.
            InstanceAPI.SaveAttribute(Me)

        End Sub

    End Class

End Namespace
