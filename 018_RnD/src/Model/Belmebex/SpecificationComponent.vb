' Wraps a component DTO as a model: reads go straight to the DTO, and edits go through the two
' SetValue overloads. Those overloads check the property name, write it by reflection, report it
' with ValueChanged and then raise NotifyPropertyChanged. Attribute, allergen and synonym lists
' are wrapped on first read and cached. AddAllergen and RemoveAllergen rebuild the DTO's allergen
' list and drop that cache, so the next read wraps the list again. CommitChanges saves only
' through a parent info field, and PropagateAPI passes a new API instance only to wrappers that
' have already been built.
Imports RnD.API
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Utilities


Namespace Model.Belmebex
''' <summary>
''' Represents a Specification Component
''' </summary>
Public Class SpecificationComponent
    Inherits CustomizationObjectWithChangeTracking(Of ComponentFullDTO, RndvSpIiComp)
    Implements ISpecificationComponent, IStandardCustomizationObject, IHasInternalDTO(Of ComponentFullDTO), IHasParent(Of IInfoField)
#Region " Notes "
    ' The model proxies the InternalDTO's properties and automatically persists changes when properties are changed
#End Region

#Region " Fields "
    ''' <summary>
    ''' Name of the DTO's Allergens property, taken from a lambda rather than a literal. AddAllergen
    ''' and RemoveAllergen pass it to ValueChanged as the key for allergen list changes.
    ''' </summary>
    Friend Shared ReadOnly AllergensPropertyName As String = Utils.GetPropertyName(Of ComponentFullDTO, IEnumerable(Of AllergenDTO))(Function(x) x.Allergens)
    ''' <summary>
    ''' Cached DTO type that every reflection lookup in this class runs against.
    ''' </summary>
    Private Shared ReadOnly mDTOType As Type = GetType(ComponentFullDTO)
    ''' <summary>
    ''' Whitelist checked by both SetValue overloads. A real DTO property that is not listed here,
    ''' such as Description or Format, makes SetValue throw "not editable".
    ''' </summary>
    Private Shared ReadOnly mEditableProperties As List(Of String) = New String() {
        Utils.GetPropertyName(Of ComponentFullDTO, Decimal?)(Function(x) x.Quantity),
        Utils.GetPropertyName(Of ComponentFullDTO, String)(Function(x) x.GroupName),
        Utils.GetPropertyName(Of ComponentFullDTO, NullableBool)(Function(x) x.ShowPercent),
        Utils.GetPropertyName(Of ComponentFullDTO, Decimal?)(Function(x) x.AbsoluteQuantity),
        Utils.GetPropertyName(Of ComponentFullDTO, Decimal?)(Function(x) x.SynonymID)
    }.ToList()

    ''' <summary>
    ''' Parent info field. It stays Nothing when an overload without it is used, unless Parent is
    ''' set later, and while it is Nothing, CommitChanges saves nothing.
    ''' </summary>
    Private mInfoField As IInfoField
    ''' <summary>
    ''' Lazily built wrappers: each stays Nothing until its property is first read. Only mAllergens
    ''' is ever reset, by AddAllergen and RemoveAllergen; the others stay cached for the object's
    ''' life.
    ''' </summary>
    Private mAttributes As IReadOnlyCollection(Of IAttribute)
    Private mDirectAllergens As IReadOnlyCollection(Of IAllergen)
    Private mAllergens As IReadOnlyCollection(Of IAllergen)
    Private mSynonyms As IReadOnlyCollection(Of ISynonym)
#End Region

#Region " Constructors "
    ''' <summary>
    ''' Initializes the object
    ''' </summary>
    Public Sub New(ByVal aSpecificationComponentDTO As ComponentFullDTO, ByVal aInfoField As IInfoField, aApi As IAPI)
        ' The base class takes ownership of the DTO and the API; everything below reads and writes
        ' through its InternalDTO.
        MyBase.New(aSpecificationComponentDTO, aApi)
        Me.mInfoField = aInfoField
    End Sub

    ''' <summary>
    ''' Initializes the object
    ''' </summary>
    Public Sub New(ByVal aSpecificationComponentDTO As ComponentFullDTO, aApi As IAPI)
        ' Builds without a parent; one can be attached later only through the IHasParent Parent
        ' setter.
        MyBase.New(aSpecificationComponentDTO, aApi)
    End Sub


    ''' <summary>
    ''' Seeds the fields directly on InternalDTO rather than through SetValue. These writes skip the
    ''' editable check and the ValueChanged and NotifyPropertyChanged calls SetValue makes, so even
    ''' non-editable fields like Description and Format can be set here.
    ''' </summary>
    Public Sub New(aSpecificationComponentDTO As ComponentFullDTO, aApi As IAPI, aName As String, aQuantity As Decimal?, aAbsoluteQuantity As Decimal?, aFormat As String, aShowPercent As NullableBool, aRelativeChildQuantities As NullableBool)
        MyBase.New(aSpecificationComponentDTO, aApi)
        Me.InternalDTO.Description = aName
        Me.InternalDTO.Quantity = aQuantity
        Me.InternalDTO.AbsoluteQuantity = aAbsoluteQuantity
        Me.InternalDTO.Format = aFormat
        Me.InternalDTO.ShowPercent = aShowPercent
        Me.InternalDTO.RelativeChildQuantities = aRelativeChildQuantities
    End Sub

#End Region

#Region " Methods "
    ''' <summary>
    ''' Set the value of properties Quantity and AbsoluteQuantity. Supports 'Empty' property
    ''' </summary>
    ''' <param name="aNumericValue">numeric value</param>
    ''' <param name="aStringValue">formatted string value</param>
    ''' <param name="aPropertyName">property name</param>
    Public Sub SetValue(ByVal aNumericValue As Decimal?, ByVal aStringValue As String, ByVal aPropertyName As String) Implements ISpecificationComponent.SetValue
        ' Existence is checked before the whitelist so the two failures give different messages.
        ' An unknown name gives "not available on cell"; a real but unlisted property gives "not
        ' editable".
        If IsValidProperty(aPropertyName) Then
            If Not mEditableProperties.Contains(aPropertyName) Then Throw New Exception($"Property {aPropertyName} is not editable!")

            ' Numeric route, taken only when the DTO property's type is Decimal?. For "Quantity"
            ' with 12.5 and text "12.50", StringQuantity is set to "12.50" (when the DTO has it),
            ' then Quantity to 12.5, and both changes are reported.
            If IsNumericProperty(aPropertyName) Then
                ' Looks up the text companion by the "String" prefix convention; GetProperty
                ' returns Nothing when the DTO has no such property, hence the guard below.
                Dim lStringProperty As Reflection.PropertyInfo = GetProperty("String" + aPropertyName)
                Dim lProperty As Reflection.PropertyInfo = GetProperty(aPropertyName)
                If Not lStringProperty Is Nothing Then lStringProperty.SetValue(InternalDTO, aStringValue)
                lProperty.SetValue(InternalDTO, aNumericValue)
                ValueChanged("String" + aPropertyName, aStringValue)
                ValueChanged(aPropertyName, aNumericValue)
            Else
                ' Non-numeric route, for example GroupName. A supplied string wins; otherwise the
                ' number's ToString is stored, so 5 with no text stores "5", and neither value
                ' stores Nothing.
                Dim lProperty As Reflection.PropertyInfo = GetProperty(aPropertyName)
                If aStringValue Is Nothing Then lProperty.SetValue(InternalDTO, If(aNumericValue.HasValue, aNumericValue.Value.ToString(), Nothing))
                If Not aStringValue Is Nothing Then lProperty.SetValue(InternalDTO, aStringValue)
                ' The reported value is read back from the DTO, so it is exactly what was stored.
                ValueChanged(aPropertyName, lProperty.GetValue(InternalDTO))
            End If
            ' Raised once, after all writes and ValueChanged calls for this edit have finished.
            NotifyPropertyChanged()
        Else
            Throw New Exception($"Property {aPropertyName} not available on cell")
        End If
    End Sub

    ''' <summary>
    ''' Set value for boolean property
    ''' </summary>
    ''' <param name="aBoolValue">boolean value</param>
    ''' <param name="aPropertyName">property name</param>
    Public Sub SetValue(ByVal aBoolValue As NullableBool, ByVal aPropertyName As String) Implements ISpecificationComponent.SetValue
        ' Same two checks, in the same order, as the numeric and string overload.
        If IsValidProperty(aPropertyName) Then
            If Not mEditableProperties.Contains(aPropertyName) Then Throw New Exception($"Property {aPropertyName} is not editable!")

            ' A valid, editable property whose type is not NullableBool, such as Quantity, falls
            ' through with no write, no notification and no exception.
            If IsNullableBoolProperty(aPropertyName) Then
                Dim lProperty As Reflection.PropertyInfo = GetProperty(aPropertyName)

                lProperty.SetValue(InternalDTO, aBoolValue)
                ValueChanged(aPropertyName, lProperty.GetValue(InternalDTO))
                NotifyPropertyChanged()
            End If
        Else
            Throw New Exception($"Property {aPropertyName} not available on cell")
        End If
    End Sub

    ''' <summary>
    ''' Case-sensitive lookup of a public instance property on the DTO type; returns Nothing when
    ''' the name does not exist.
    ''' </summary>
    Private Function GetProperty(ByVal aPropertyName As String) _
        As Reflection.PropertyInfo
        Return mDTOType.GetProperty(aPropertyName)
    End Function

    Private Function IsNumericProperty(aPropertyName As String) As Boolean
        ' Matches only when the declared type is exactly Decimal?; a plain Decimal property such
        ' as Identifier would not count as numeric here.
        Return mDTOType.GetProperty(aPropertyName, GetType(Decimal?)) IsNot Nothing
    End Function

    Private Function IsNullableBoolProperty(aPropertyName As String) As Boolean
        ' Same exact-type test for NullableBool, used to gate the boolean SetValue overload.
        Return mDTOType.GetProperty(aPropertyName, GetType(NullableBool)) IsNot Nothing
    End Function

    Private Function IsValidProperty(aProperty As String) As Boolean
        Return mDTOType.GetProperty(aProperty) IsNot Nothing
    End Function

#End Region

#Region " ISpecificationComponent Members "
    Public ReadOnly Property Id As Decimal? Implements ISpecificationComponent.ID
        Get
            Return Me.InternalDTO.ID
        End Get
    End Property

    Public ReadOnly Property ShortDescription As String Implements ISpecificationComponent.ShortDescription
        Get
            Return Me.InternalDTO.ShortDescription
        End Get
    End Property

    Public ReadOnly Property Description As String Implements ISpecificationComponent.Description
        Get
            Return Me.InternalDTO.Description
        End Get
    End Property

    ''' <summary>
    ''' The version is taken from the DTO's ObjectVersion field.
    ''' </summary>
    Public ReadOnly Property Version As Decimal? Implements ISpecificationComponent.Version
        Get
            Return Me.InternalDTO.ObjectVersion
        End Get
    End Property

    Public ReadOnly Property Status As Decimal? Implements ISpecificationComponent.Status
        Get
            Return Me.InternalDTO.Status
        End Get
    End Property

    Public ReadOnly Property StatusDescription As String Implements ISpecificationComponent.StatusDescription
        Get
            Return Me.InternalDTO.StatusDescription
        End Get
    End Property

    ''' <summary>
    ''' IsActive comes from the DTO's Active field.
    ''' </summary>
    Public ReadOnly Property IsActive As NullableBool Implements ISpecificationComponent.IsActive
        Get
            Return Me.InternalDTO.Active
        End Get
    End Property

    ''' <summary>
    ''' OrderNumber comes from the DTO's Sequence field.
    ''' </summary>
    Public ReadOnly Property OrderNumber As Decimal? Implements ISpecificationComponent.OrderNumber
        Get
            Return Me.InternalDTO.Sequence
        End Get
    End Property

    Public ReadOnly Property ParentIdentifier As Decimal? Implements ISpecificationComponent.ParentIdentifier
        Get
            Return Me.InternalDTO.ParentIdentifier
        End Get
    End Property

    Public ReadOnly Property Identifier As Decimal Implements ISpecificationComponent.Identifier
        Get
            Return Me.InternalDTO.Identifier
        End Get
    End Property

    Public ReadOnly Property Format As String Implements ISpecificationComponent.Format
        Get
            Return Me.InternalDTO.Format
        End Get
    End Property

    Public ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute) _
        Implements ISpecificationComponent.Attributes
        Get
            ' Built once on first read. This component is passed as the owner of the attribute
            ' wrappers.
            If mAttributes Is Nothing Then
                ' Replaces the DTO's sequence with a materialized list before wrapping, so a
                ' deferred sequence is evaluated only once. Later reads of the DTO then return
                ' that same list.
                Me.InternalDTO.Attributes = Me.InternalDTO.Attributes.ToList()
                mAttributes = WrapperConverter.GetComponentAttributes(Me.InternalDTO.Attributes, API, Me)
            End If
            Return mAttributes
        End Get
    End Property

    Public ReadOnly Property DirectAllergens _
        As IReadOnlyCollection(Of IAllergen) Implements ISpecificationComponent.DirectAllergens
        Get
            ' Same lazy pattern as Attributes. Nothing here resets mDirectAllergens, so this cache
            ' is kept for the object's whole life.
            If mDirectAllergens Is Nothing Then
                Me.InternalDTO.DirectAllergens = Me.InternalDTO.DirectAllergens.ToList()
                mDirectAllergens = WrapperConverter.GetAllergens(Me.InternalDTO.DirectAllergens, API)
            End If
            Return mDirectAllergens
        End Get
    End Property

    Public ReadOnly Property Allergens _
        As IReadOnlyCollection(Of IAllergen) Implements ISpecificationComponent.Allergens
        Get
            ' Reset to Nothing by AddAllergen and RemoveAllergen, so a read after either of them
            ' wraps the updated DTO list.
            If mAllergens Is Nothing Then
                Me.InternalDTO.Allergens = Me.InternalDTO.Allergens.ToList()
                mAllergens = WrapperConverter.GetAllergens(Me.InternalDTO.Allergens, API)
            End If
            Return mAllergens
        End Get
    End Property

    Public ReadOnly Property Synonyms As IReadOnlyCollection(Of ISynonym) Implements ISpecificationComponent.Synonyms
        Get
            ' Same lazy wrap-and-cache pattern, applied to the synonym DTOs.
            If mSynonyms Is Nothing Then
                Me.InternalDTO.Synonyms = Me.InternalDTO.Synonyms.ToList()
                mSynonyms = WrapperConverter.GetSynonyms(Me.InternalDTO.Synonyms, API)
            End If
            Return mSynonyms
        End Get
    End Property

    Public Property Quantity As Decimal? Implements ISpecificationComponent.Quantity
        Get
            Return Me.InternalDTO.Quantity
        End Get
        Set(ByVal value As Decimal?)
            Dim lPropertyName As String = Utils.GetPropertyName(Of ComponentFullDTO, Decimal?)(Function(x) x.Quantity)
            ' Formats the number with the component's own Format. If the formatter reports the
            ' result invalid, the number is still stored but its text companion is set to Nothing.
            Dim lFormattedValue As IFormattedValue = API.ValueFormatter.FormatResult(value, Nothing, Me.Format)
            If lFormattedValue.IsValid Then
                SetValue(value, lFormattedValue.StringValue, lPropertyName)
            Else
                SetValue(value, Nothing, lPropertyName)
            End If
        End Set
    End Property

    Public Property GroupName As String Implements ISpecificationComponent.GroupName
        Get
            Return Me.InternalDTO.GroupName
        End Get
        Set(ByVal value As String)
            Dim lNumericValue As Decimal? = Nothing
            ' GroupName is a String property, so SetValue takes the non-numeric route. The string
            ' is stored as given, and a Nothing value stores Nothing because the numeric argument
            ' is empty too.
            SetValue(lNumericValue, value, Utils.GetPropertyName(Of ComponentFullDTO, String)(Function(x) x.GroupName))
        End Set
    End Property

    Public Property ShowPercent As NullableBool Implements ISpecificationComponent.ShowPercent
        Get
            Return Me.InternalDTO.ShowPercent
        End Get
        Set(ByVal value As NullableBool)
            ' Goes through the NullableBool overload, which applies the same whitelist before
            ' writing ShowPercent.
            SetValue(value, Utils.GetPropertyName(Of ComponentFullDTO, NullableBool)(Function(x) x.ShowPercent))
        End Set
    End Property

    Public Property AbsoluteQuantity As Decimal? Implements ISpecificationComponent.AbsoluteQuantity
        Get
            Return Me.InternalDTO.AbsoluteQuantity
        End Get
        Set(ByVal value As Decimal?)
            Dim lPropertyName As String = Utils.GetPropertyName(Of ComponentFullDTO, Decimal?)(Function(x) x.AbsoluteQuantity)
            ' Same formatting rule as Quantity: the companion text is taken from the formatter
            ' only when it reports a valid result.
            Dim lFormattedValue As IFormattedValue = API.ValueFormatter.FormatResult(value, Nothing, Me.Format)
            If lFormattedValue.IsValid Then
                SetValue(value, lFormattedValue.StringValue, lPropertyName)
            Else
                SetValue(value, Nothing, lPropertyName)
            End If
        End Set
    End Property

    Public ReadOnly Property FunctionName As String Implements ISpecificationComponent.FunctionName
        Get
            Return Me.InternalDTO.FunctionName
        End Get
    End Property

    Public ReadOnly Property QuantitiesRelativeToGroup As NullableBool Implements ISpecificationComponent.QuantitiesRelativeToGroup
        Get
            Return Me.InternalDTO.QuantitiesRelativeToGroup
        End Get
    End Property

    Public ReadOnly Property QuantitiesRelativeToFunction As NullableBool Implements ISpecificationComponent.QuantitiesRelativeToFunction
        Get
            Return Me.InternalDTO.QuantitiesRelativeToFunction
        End Get
    End Property

    Public ReadOnly Property RelativeChildQuantities As NullableBool Implements ISpecificationComponent.RelativeChildQuantities
        Get
            Return Me.InternalDTO.RelativeChildQuantities
        End Get
    End Property

    Public ReadOnly Property ShowFunctionPercent As NullableBool Implements ISpecificationComponent.ShowFunctionPercent
        Get
            Return Me.InternalDTO.ShowFunctionPercent
        End Get
    End Property

    Public ReadOnly Property ShowGroupPercent As NullableBool Implements ISpecificationComponent.ShowGroupPercent
        Get
            Return Me.InternalDTO.ShowGroupPercent
        End Get
    End Property

    Public Property SynonymID As Decimal? Implements ISpecificationComponent.SynonymID
        Get
            Return Me.InternalDTO.SynonymID
        End Get
        Set(value As Decimal?)
            Dim lPropertyName As String = Utils.GetPropertyName(Of ComponentFullDTO, Decimal?)(Function(x) x.SynonymID)

            ' SynonymID goes through the same numeric route and formatting as the quantities. Its
            ' text companion is written only if the DTO declares a property with the "String"
            ' prefix for it.
            Dim lFormattedValue As IFormattedValue = API.ValueFormatter.FormatResult(value, Nothing, Me.Format)
            If lFormattedValue.IsValid Then
                SetValue(value, lFormattedValue.StringValue, lPropertyName)
            Else
                SetValue(value, Nothing, lPropertyName)
            End If
        End Set
    End Property

    Public Sub AddAllergen(aAllergenToAdd As IAllergen) Implements ISpecificationComponent.AddAllergen
        ' Checks run in order: null argument, then a duplicate ID in either allergen list, then
        ' the wrapper type. A duplicate is rejected even if it is only in DirectAllergens.
        If aAllergenToAdd Is Nothing Then Throw New ArgumentNullException("aAllergenToAdd")
        If (Me.InternalDTO.Allergens.Any(Function(x) x.ID.Equals(aAllergenToAdd.ID)) _
            OrElse Me.InternalDTO.DirectAllergens.Any(Function(x) x.ID.Equals(aAllergenToAdd.ID))) Then Throw New BusinessException("Allergen already added to the Component!")
        ' The DTO list holds AllergenDTO objects, so only wrappers that expose one through
        ' IHasInternalDTO can be added.
        If (Not GetType(IHasInternalDTO(Of AllergenDTO)).IsAssignableFrom(aAllergenToAdd.GetType)) Then Throw New BusinessException($"Type '{aAllergenToAdd.GetType.ToString}' cannot be assigned as Allergen to the Component!")

        Dim lAllergenDTO As AllergenDTO = CType(aAllergenToAdd, IHasInternalDTO(Of AllergenDTO)).InternalDTO

        ' A new list is built and assigned rather than changing the current sequence in place.
        ' ValueChanged then receives a fresh sequence that includes the addition.
        Dim lAllergens As List(Of AllergenDTO) = Me.InternalDTO.Allergens.ToList
        lAllergens.Add(lAllergenDTO)
        Me.InternalDTO.Allergens = lAllergens.AsEnumerable
        ' Drops the cached wrappers so the next Allergens read includes the new entry.
        mAllergens = Nothing
        ValueChanged(AllergensPropertyName, Me.InternalDTO.Allergens)
        NotifyPropertyChanged()
    End Sub

    Public Sub RemoveAllergen(aAllergenID As Decimal) Implements ISpecificationComponent.RemoveAllergen
        ' Direct allergens are checked first, so an ID in both lists gets the direct-allergen
        ' error rather than being removed.
        If Me.InternalDTO.DirectAllergens.Any(Function(x) x.ID.Equals(aAllergenID)) Then Throw New BusinessException($"Allergen with ID {aAllergenID} is a Direct Allergen, cannot be removed!")
        If Not Me.InternalDTO.Allergens.Any(Function(x) x.ID.Equals(aAllergenID)) Then Throw New BusinessException($"Allergen with ID {aAllergenID} is not added to the Component!")

        ' The assigned value is a deferred Where over a snapshot list. It is evaluated when it is
        ' next enumerated, for example by the Allergens getter's ToList.
        Me.InternalDTO.Allergens = Me.InternalDTO.Allergens.ToList.Where(Function(x) Not x.ID.Equals(aAllergenID)).AsEnumerable
        mAllergens = Nothing
        ValueChanged(AllergensPropertyName, Me.InternalDTO.Allergens)
        NotifyPropertyChanged()
    End Sub
#End Region

#Region " IHasInternalDTO members "
    ''' <summary>
    ''' Private explicit implementation, so callers reach the DTO only through the interface.
    ''' AddAllergen relies on the same pattern to pull the DTO out of allergen wrappers.
    ''' </summary>
    Private ReadOnly Property HasInternalDTO_InternalDTO As ComponentFullDTO Implements IHasInternalDTO(Of ComponentFullDTO).InternalDTO
        Get
            Return Me.InternalDTO
        End Get
    End Property
#End Region

#Region "IHasParent(Of IInfoField) Implementation"
    ''' <summary>
    ''' Reachable only through IHasParent. Setting it to an info field is what enables CommitChanges
    ''' to save.
    ''' </summary>
    Private Property Parent As IInfoField Implements IHasParent(Of IInfoField).Parent
        Get
            Return Me.mInfoField
        End Get
        Set(ByVal value As IInfoField)
            Me.mInfoField = value
        End Set
    End Property
#End Region

#Region "Override for 'StringQuantity' property"
    ''' <summary>
    ''' Text form of Quantity. The numeric route of SetValue also writes it whenever Quantity or
    ''' AbsoluteQuantity is set.
    ''' </summary>
    Public Property StringQuantity As String Implements Global.RnD.Model.ISpecificationComponent.StringQuantity
        Get
            Return Me.InternalDTO.StringQuantity
        End Get
        Set(value As String)
            Dim lNumericValue As Decimal? = Nothing
            SetValue(lNumericValue, value, Utils.GetPropertyName(Of ComponentFullDTO, String)(Function(x) x.StringQuantity))
        End Set
    End Property
#End Region

#Region " Additional dat for Component"
    ''' <summary>
    ''' Groups, Functions and Translations are returned straight from the DTO without wrapping or
    ''' caching. For Translations this is the DTO's own List object.
    ''' </summary>
    Public ReadOnly Property Groups As IEnumerable(Of ComponentGroupDTO) Implements Global.RnD.Model.ISpecificationComponent.Groups
        Get
            Return Me.InternalDTO.Groups
        End Get
    End Property

    Public ReadOnly Property Functions As IEnumerable(Of ComponentFunctionDTO) Implements Global.RnD.Model.ISpecificationComponent.Functions
        Get
            Return Me.InternalDTO.Functions
        End Get
    End Property

    Public ReadOnly Property Translations As List(Of TranslationDTO) Implements Global.RnD.Model.ISpecificationComponent.Translations
        Get
            Return Me.InternalDTO.Translations
        End Get
    End Property
#End Region

#Region " Overrides "
    Friend Overrides Sub CommitChanges()
        ' Saves the whole parent info field rather than the component alone. UpdateCopy runs only
        ' after SaveInfoField returns, so a failed save leaves it uncalled.
        If mInfoField IsNot Nothing Then
            InstanceAPI.SaveInfoField(mInfoField)
            UpdateCopy(InternalDTO)
        End If
    End Sub

    Protected Overrides Sub PropagateAPI(aApi As IAPI)
        ' Only wrappers already built are updated. Ones built later take the current API when
        ' their getter runs.
        If mDirectAllergens IsNot Nothing Then
            For Each lAllergen As IAllergen In mDirectAllergens
                lAllergen.SetAPIInstance(aApi)
            Next
        End If

        If mAttributes IsNot Nothing Then
            For Each lAttribute As IAttribute In mAttributes
                lAttribute.SetAPIInstance(aApi)
            Next
        End If

        If mAllergens IsNot Nothing Then
            For Each lAllergen As IAllergen In mAllergens
                lAllergen.SetAPIInstance(aApi)
            Next
        End If

        If mSynonyms IsNot Nothing Then
            For Each lSynonym As ISynonym In mSynonyms
                lSynonym.SetAPIInstance(aApi)
            Next
        End If
    End Sub
#End Region

End Class
End Namespace
