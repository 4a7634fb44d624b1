' Wraps one bill-of-material item DTO so it can be read and edited through ISpecificationBomItem,
' and tracks its changes through the CustomizationObjectWithChangeTracking base. Each property
' setter passes a property name and a value to one of three SetValue overloads. These find the DTO
' property by reflection, refuse names that are not on the editable list, write the value, and
' then call ValueChanged and NotifyPropertyChanged in that order. The item's attribute wrappers
' are built lazily and get the new API instance when it is propagated. Saving goes through the
' parent info field held in mInfoField rather than through the item itself.
Imports System.Reflection
Imports RnD.API
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Model.Belmebex
Imports RnD.Model.Meta
Imports RnD.Utilities
Imports RnD.Model.EF

Namespace Model
  Public Class SpecificationBomItem
    Inherits CustomizationObjectWithChangeTracking(Of BillOfMaterialItemFullDTO, RndvBomItem)
    Implements ISpecificationBomItem, IStandardCustomizationObject, IHasInternalDTO(Of BillOfMaterialItemFullDTO), IHasParent(Of IInfoField)

    ''' <summary>
    ''' Use this constructor when the item will be committed, because CommitChanges saves the info
    ''' field given here.
    ''' </summary>
    Sub New(aBomItemDTO As BillOfMaterialItemFullDTO, aInfoField As IInfoField, aApi As IAPI)
      MyBase.New(aBomItemDTO, aApi)
      mInfoField = aInfoField
    End Sub

    ''' <summary>
    ''' Leaves mInfoField as Nothing. It stays Nothing until the Parent setter assigns one, and
    ''' CommitChanges passes that value on as it is.
    ''' </summary>
    Sub New(aBomItemDTO As BillOfMaterialItemFullDTO, aApi As IAPI)
      MyBase.New(aBomItemDTO, aApi)
    End Sub

    ''' <summary>
    ''' Always returns a value: the non-nullable ItemNumber is wrapped, so callers never see Nothing
    ''' here.
    ''' </summary>
    Public ReadOnly Property BomItemId As Decimal? Implements ISpecificationBomItem.BomItemId
      Get
        Return New Decimal?(InternalDTO.ItemNumber)
      End Get
    End Property

    ''' <summary>
    ''' The item's number within its bill of material, as BomItemId.
    ''' </summary>
    Public ReadOnly Property Sequence As Decimal Implements ISpecificationBomItem.Sequence
      Get
        Return InternalDTO.ItemNumber
      End Get
    End Property

    Public ReadOnly Property MinimumQuantity As Decimal? Implements ISpecificationBomItem.MinimumQuantity
      Get
        Return InternalDTO.MinimumQuantity
      End Get
    End Property

    Public ReadOnly Property MaximumQuantity As Decimal? Implements ISpecificationBomItem.MaximumQuantity
      Get
        Return InternalDTO.MaximumQuantity
      End Get
    End Property

    Friend Overrides ReadOnly Property Entity As RndvBomItem
      Get
        Return MyBase.Entity
      End Get
    End Property

    Private mAttributes As IReadOnlyCollection(Of IAttribute)
    ''' <summary>
    ''' Built on first read and then cached, so later calls return the same wrapper collection even
    ''' if the DTO's attributes change.
    ''' </summary>
    Public ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute) Implements ISpecificationBomItem.Attributes
      Get
        If mAttributes Is Nothing Then
          ' Turns the DTO's attribute sequence into a list and stores it back on the DTO before
          ' wrapping. This way the wrappers are built from one concrete collection and not from a
          ' sequence that would be enumerated again.
          InternalDTO.Attributes = InternalDTO.Attributes.ToList()
          mAttributes = WrapperConverter.GetBomItemAttributes(InternalDTO.Attributes, API, Me)
        End If
        Return mAttributes
      End Get
    End Property

    Public Overloads Property Quantity As Decimal? Implements ISpecificationBomItem.Quantity
      Get
        Return InternalDTO.Quantity
      End Get

      Set(value As Decimal?)
        ' Numeric setters pass Nothing as the string argument, so SetValue takes its numeric
        ' branch for Decimal or Decimal? DTO properties.
        SetValue(value, Nothing, Utils.GetPropertyName(Of BillOfMaterialItem, Decimal?)(Function(x) x.Quantity))
      End Set
    End Property

    Public Property ConversionQuantity As Decimal? Implements ISpecificationBomItem.ConversionQuantity
      Get
        ' Derived, not stored: the getter multiplies Quantity by ConversionFactor. For example,
        ' Quantity 4 and ConversionFactor 2.5 give 10. If either one is Nothing, the result is
        ' Nothing.
        Dim lQuantity = InternalDTO.Quantity
        Dim lConversionFactor = InternalDTO.ConversionFactor
        If lQuantity.HasValue And lConversionFactor.HasValue Then
          Return lQuantity*lConversionFactor
        Else
          Return Nothing
        End If
      End Get
      Set(value As Decimal?)
        SetValue(value, Nothing, Utils.GetPropertyName(Of BillOfMaterialItem, Decimal?)(Function(x) x.ConversionQuantity))
      End Set
    End Property

    Public Overloads Property Unit As String Implements ISpecificationBomItem.Unit
      Get
        Return InternalDTO.Unit
      End Get
      Set(value As String)
        ' String setters pass Nothing as the number, so SetValue writes the string as given. That
        ' includes Nothing, because a null string with no number falls through to writing Nothing.
        SetValue(Nothing, value, Utils.GetPropertyName(Of BillOfMaterialItem, String)(Function(x) x.Unit))
      End Set
    End Property

    Public Property ConversionFactor As Decimal? Implements ISpecificationBomItem.ConversionFactor
      Get
        Return InternalDTO.ConversionFactor
      End Get
      Set(value As Decimal?)
        SetValue(value, Nothing, Utils.GetPropertyName(Of BillOfMaterialItem, Decimal?)(Function(x) x.ConversionFactor))
      End Set
    End Property

    Public Overloads Property ToUnit As String Implements ISpecificationBomItem.ToUnit
      Get
        Return InternalDTO.ToUnit
      End Get
      Set(value As String)
        SetValue(Nothing, value, Utils.GetPropertyName(Of BillOfMaterialItem, String)(Function(x) x.ToUnit))
      End Set
    End Property

    Public Overloads Property CalculationFlag As Boolean Implements ISpecificationBomItem.CalculationFlag
      Get
        ' Only NullableBool.True reads as True. False and any other enum value read as False.
        Return InternalDTO.CalculationFlag = Enums.NullableBool.True
      End Get
      Set(value As Boolean)
        ' The If expression has type NullableBool, so this call binds to the NullableBool overload
        ' of SetValue and not to the Boolean one.
        SetValue(If(value, Enums.NullableBool.True, Enums.NullableBool.False), Utils.GetPropertyName(Of BillOfMaterialItem, Enums.NullableBool)(Function(x) x.CalculationFlag))
      End Set
    End Property

    Public Overloads Property ComponentMaterialValue As String Implements ISpecificationBomItem.ComponentMaterialValue
      Get
        Return InternalDTO.ComponentMaterialValue
      End Get
      Set(value As String)
        SetValue(Nothing, value, Utils.GetPropertyName(Of BillOfMaterialItem, String)(Function(x) x.ComponentMaterialValue))
      End Set
    End Property


    Public Overloads Property ComponentDescription As String Implements ISpecificationBomItem.ComponentDescription
      Get
        Return InternalDTO.ComponentDescription
      End Get
      Set(value As String)
        SetValue(Nothing, value, Utils.GetPropertyName(Of BillOfMaterialItem, String)(Function(x) x.ComponentDescription))
      End Set
    End Property

    Public Overloads Property ComponentLocationShortDescription As String Implements ISpecificationBomItem.ComponentLocationShortDescription
      Get
        Return InternalDTO.ComponentLocationShortDescription
      End Get
      Set(value As String)
        SetValue(Nothing, value, Utils.GetPropertyName(Of BillOfMaterialItem, String)(Function(x) x.ComponentLocationShortDescription))
      End Set
    End Property

    Public Overloads Property MakeUp As Enums.NullableBool Implements ISpecificationBomItem.MakeUp
      Get
        Return InternalDTO.MakeUp
      End Get
      Set(value As Enums.NullableBool)
        SetValue(value, Utils.GetPropertyName(Of BillOfMaterialItem, Enums.NullableBool)(Function(x) x.MakeUp))
      End Set
    End Property

    Public Overloads Property Yield As Decimal Implements ISpecificationBomItem.Yield
      Get
        Return InternalDTO.Yield
      End Get
      Set(value As Decimal)
        ' The non-nullable Yield is widened to Decimal? so it can use the numeric overload.
        SetValue(value, Nothing, Utils.GetPropertyName(Of BillOfMaterialItem, Decimal?)(Function(x) x.Yield))
      End Set
    End Property

    Public Overloads Property Alternative As Decimal? Implements ISpecificationBomItem.Alternative
      Get
        Return InternalDTO.Alternative
      End Get
      Set(value As Decimal?)
        SetValue(value, Nothing, Utils.GetPropertyName(Of BillOfMaterialItem, Decimal?)(Function(x) x.Alternative))
      End Set
    End Property

    Public Overloads Property BomUsage As Decimal? Implements ISpecificationBomItem.BomUsage
      Get
        Return InternalDTO.BomUsage
      End Get
      Set(value As Decimal?)
        SetValue(value, Nothing, Utils.GetPropertyName(Of BillOfMaterialItem, Decimal?)(Function(x) x.BomUsage))
      End Set
    End Property

    Public Overloads Property FixedQuantity As Boolean Implements ISpecificationBomItem.FixedQuantity
      Get
        Return InternalDTO.FixedQuantity
      End Get
      Set(value As Boolean)
        ' Passing a Boolean binds to the Boolean overload. That overload writes the boxed value
        ' because FixedQuantity is a plain Boolean DTO property.
        SetValue(value, Utils.GetPropertyName(Of BillOfMaterialItem, Boolean)(Function(x) x.FixedQuantity))
      End Set
    End Property

    Public Overloads Property MaterialValue As String Implements ISpecificationBomItem.MaterialValue
      Get
        Return InternalDTO.MaterialValue
      End Get
      Set(value As String)
        SetValue(Nothing, value, Utils.GetPropertyName(Of BillOfMaterialItem, String)(Function(x) x.MaterialValue))
      End Set
    End Property

    Public Overloads Property ComponentScrap As Decimal? Implements ISpecificationBomItem.ComponentScrap
      Get
        Return InternalDTO.ComponentScrap
      End Get
      Set(value As Decimal?)
        SetValue(value, Nothing, Utils.GetPropertyName(Of BillOfMaterialItem, Decimal?)(Function(x) x.ComponentScrap))
      End Set
    End Property

    Public Overloads Property BulkMaterial As Boolean Implements ISpecificationBomItem.BulkMaterial
      Get
        Return InternalDTO.BulkMaterial
      End Get
      Set(value As Boolean)
        SetValue(value, Utils.GetPropertyName(Of BillOfMaterialItem, Boolean)(Function(x) x.BulkMaterial))
      End Set
    End Property

    Public Property IssueLocation As String Implements ISpecificationBomItem.IssueLocation
      Get
        Return InternalDTO.IssueLocation
      End Get
      Set(value As String)
        SetValue(Nothing, value, Utils.GetPropertyName(Of BillOfMaterialItem, String)(Function(x) x.IssueLocation))
      End Set
    End Property

    Public Overloads Property RelevencyToCosting As Boolean Implements ISpecificationBomItem.RelevencyToCosting
      Get
        Return InternalDTO.RelevencyToCosting
      End Get
      Set(value As Boolean)
        SetValue(value, Utils.GetPropertyName(Of BillOfMaterialItem, Boolean)(Function(x) x.RelevencyToCosting))
      End Set
    End Property

    ''' <summary>
    ''' Checks first that the DTO has the property (otherwise "not available on cell") and then that
    ''' it is on the editable list. Only after both checks pass is anything written.
    ''' </summary>
    Public Overloads Sub SetValue(aNumericValue As Decimal?, aStringValue As String, aPropertyName As String) Implements ISpecificationBomItem.SetValue
      If IsValidProperty(aPropertyName) Then
        If Not mEditableProperties.Contains(aPropertyName) Then
          Throw New Exception($"Property {aPropertyName} is not editable!")
        End If

        If IsNumericProperty(aPropertyName) Then
          ' Numeric properties get the Decimal? argument as it is, and aStringValue is ignored.
          ' ValueChanged receives the argument itself, not a value read back from the DTO.
          GetProperty(aPropertyName).SetValue(InternalDTO, aNumericValue)
          ValueChanged(aPropertyName, aNumericValue)
        Else
          Dim lProperty = GetProperty(aPropertyName)
          ' For a non-numeric property with no string given, the number is turned into text with
          ' Decimal.ToString, which uses the current culture. So 2.5 is stored as "2.5" under an
          ' invariant-style culture. If both arguments are Nothing, the property is set to
          ' Nothing.
          If aStringValue Is Nothing Then
            lProperty.SetValue(InternalDTO, If(aNumericValue.HasValue, aNumericValue.Value.ToString(), Nothing))
          Else
            lProperty.SetValue(InternalDTO, aStringValue)
          End If

          ' Reads the stored value back, so ValueChanged sees exactly what the DTO now holds.
          ValueChanged(aPropertyName, lProperty.GetValue(InternalDTO))
        End If

        ' Raised only after ValueChanged, so anything listening to property changes sees the
        ' change that has already been recorded.
        NotifyPropertyChanged()
      Else
        Throw New Exception($"Property {aPropertyName} not available on cell")
      End If
    End Sub

    ''' <summary>
    ''' Handles both kinds of flag. NullableBool properties get True or False mapped from the
    ''' Boolean, and plain Boolean properties get the boxed value. For a valid, editable property of
    ''' any other type, nothing is written and no notification is raised.
    ''' </summary>
    Public Overloads Sub SetValue(aBoolValue As Boolean, aPropertyName As String) Implements ISpecificationBomItem.SetValue
      If IsValidProperty(aPropertyName) Then
        If Not mEditableProperties.Contains(aPropertyName) Then
          Throw New Exception($"Property {aPropertyName} is not editable!")
        End If

        If IsNullableBoolProperty(aPropertyName) OrElse IsBoolProperty(aPropertyName) Then
          Dim lProperty = GetProperty(aPropertyName)
          ' CObj gives both branches of the inner If the common type Object, so either the enum or
          ' the Boolean can be passed to PropertyInfo.SetValue.
          lProperty.SetValue(InternalDTO, If(IsNullableBoolProperty(aPropertyName), If(aBoolValue, Enums.NullableBool.True, Enums.NullableBool.False), CObj(aBoolValue)))
          ValueChanged(aPropertyName, lProperty.GetValue(InternalDTO))
          NotifyPropertyChanged()
        End If
      Else
        Throw New Exception($"Property {aPropertyName} not available on cell")
      End If
    End Sub

    ''' <summary>
    ''' Writes the enum value unchanged, including any value other than True or False. A valid,
    ''' editable property that is not NullableBool is silently left alone.
    ''' </summary>
    Public Overloads Sub SetValue(aBoolValue As Enums.NullableBool, aPropertyName As String) Implements ISpecificationBomItem.SetValue
      If IsValidProperty(aPropertyName) Then
        If Not mEditableProperties.Contains(aPropertyName) Then
          Throw New Exception($"Property {aPropertyName} is not editable!")
        End If

        If IsNullableBoolProperty(aPropertyName) Then
          Dim lProperty = GetProperty(aPropertyName)
          lProperty.SetValue(InternalDTO, aBoolValue)
          ValueChanged(aPropertyName, lProperty.GetValue(InternalDTO))
          NotifyPropertyChanged()
        End If
      Else
        Throw New Exception($"Property {aPropertyName} not available on cell")
      End If
    End Sub

    Private Function GetProperty(aPropertyName As String) As PropertyInfo
      ' All reflection lookups run against the shared BillOfMaterialItemFullDTO type, not against
      ' the runtime type of InternalDTO.
      Return mDTOType.GetProperty(aPropertyName)
    End Function

    Private Function IsNumericProperty(aPropertyName As String) As Boolean
      ' GetProperty with a return type matches only the exact type, so Decimal? and plain Decimal
      ' are each checked.
      Return mDTOType.GetProperty(aPropertyName, GetType(Decimal?)) IsNot Nothing OrElse mDTOType.GetProperty(aPropertyName, GetType(Decimal)) IsNot Nothing
    End Function

    Private Function IsNullableBoolProperty(aPropertyName As String) As Boolean
      ' Matches only properties declared exactly as Enums.NullableBool.
      Return mDTOType.GetProperty(aPropertyName, GetType(Enums.NullableBool)) IsNot Nothing
    End Function

    Private Function IsBoolProperty(aPropertyName As String) As Boolean
      Return mDTOType.GetProperty(aPropertyName, GetType(Boolean)) IsNot Nothing
    End Function

    ''' <summary>
    ''' Existence is the only check here. Editability is checked separately against
    ''' mEditableProperties.
    ''' </summary>
    Private Function IsValidProperty(aProperty As String) As Boolean
      Return mDTOType.GetProperty(aProperty) IsNot Nothing
    End Function

#Region "Private Members"
    ''' <summary>
    ''' Whitelist used by every SetValue overload. Setters look names up by string, and they build
    ''' those names from BillOfMaterialItem. So a property added here must have the same name on
    ''' BillOfMaterialItem and on BillOfMaterialItemFullDTO, or its setter throws "not editable".
    ''' </summary>
    Shared ReadOnly mEditableProperties As List(Of String) = New List(Of String) From {
      Utils.GetPropertyName(Of BillOfMaterialItemFullDTO, Decimal?)(Function(x) x.Quantity),
      Utils.GetPropertyName(Of BillOfMaterialItemFullDTO, Decimal?)(Function(x) x.ConversionQuantity),
      Utils.GetPropertyName(Of BillOfMaterialItemFullDTO, Decimal?)(Function(x) x.ConversionFactor),
      Utils.GetPropertyName(Of BillOfMaterialItemFullDTO, String)(Function(x) x.Unit),
      Utils.GetPropertyName(Of BillOfMaterialItemFullDTO, String)(Function(x) x.ToUnit),
      Utils.GetPropertyName(Of BillOfMaterialItemFullDTO, String)(Function(x) x.ComponentDescription),
      Utils.GetPropertyName(Of BillOfMaterialItemFullDTO, String)(Function(x) x.ComponentMaterialValue),
      Utils.GetPropertyName(Of BillOfMaterialItemFullDTO, String)(Function(x) x.ComponentLocationShortDescription),
      Utils.GetPropertyName(Of BillOfMaterialItemFullDTO, Enums.NullableBool)(Function(x) x.CalculationFlag),
      Utils.GetPropertyName(Of BillOfMaterialItemFullDTO, Enums.NullableBool)(Function(x) x.MakeUp),
      Utils.GetPropertyName(Of BillOfMaterialItemFullDTO, Decimal?)(Function(x) x.Alternative),
      Utils.GetPropertyName(Of BillOfMaterialItemFullDTO, Decimal?)(Function(x) x.BomUsage),
      Utils.GetPropertyName(Of BillOfMaterialItemFullDTO, Boolean)(Function(x) x.FixedQuantity),
      Utils.GetPropertyName(Of BillOfMaterialItemFullDTO, String)(Function(x) x.MaterialValue),
      Utils.GetPropertyName(Of BillOfMaterialItemFullDTO, Decimal?)(Function(x) x.ComponentScrap),
      Utils.GetPropertyName(Of BillOfMaterialItemFullDTO, Boolean)(Function(x) x.BulkMaterial),
      Utils.GetPropertyName(Of BillOfMaterialItemFullDTO, String)(Function(x) x.IssueLocation),
      Utils.GetPropertyName(Of BillOfMaterialItemFullDTO, Boolean)(Function(x) x.RelevencyToCosting),
      Utils.GetPropertyName(Of BillOfMaterialItemFullDTO, Decimal)(Function(x) x.Yield)
    }
    Shared ReadOnly mDTOType As Type = GetType(BillOfMaterialItemFullDTO)
    ''' <summary>
    ''' Set by the three-argument constructor or by the Parent setter. CommitChanges depends on it.
    ''' </summary>
    Private mInfoField As IInfoField
#End Region

    ''' <summary>
    ''' Explicit interface implementation, so outside code can reach the internal DTO only through
    ''' IHasInternalDTO.
    ''' </summary>
    Private ReadOnly Property IHasInternalDTO_InternalDTO As BillOfMaterialItemFullDTO Implements IHasInternalDTO(Of BillOfMaterialItemFullDTO).InternalDTO
      Get
        Return InternalDTO
      End Get
    End Property

    ''' <summary>
    ''' Private but reachable through IHasParent, which lets the owning info field be attached after
    ''' construction.
    ''' </summary>
    Private Property Parent As IInfoField Implements IHasParent(Of IInfoField).Parent
      Get
        Return mInfoField
      End Get
      Set(value As IInfoField)
        mInfoField = value
      End Set
    End Property

    Friend Overrides Sub CommitChanges()
      ' The save goes through the owning info field, not through this item. UpdateCopy is called
      ' with the current DTO only after SaveInfoField returns, so if the save throws, UpdateCopy
      ' is skipped.
      InstanceAPI.SaveInfoField(mInfoField)
      UpdateCopy(InternalDTO)
    End Sub

    Protected Overrides Sub PropagateAPI(aApi As IAPI)
      ' Wrappers that were never built are skipped. Those that are built later through Attributes
      ' receive the current API from the base class property at that time.
      If mAttributes IsNot Nothing Then
        For Each lAttribute In mAttributes
          lAttribute.SetAPIInstance(aApi)
        Next
      End If
    End Sub

  End Class
End Namespace
