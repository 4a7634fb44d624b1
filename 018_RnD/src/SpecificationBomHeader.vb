' Wraps a BillOfMaterialHeaderDTO as a change-tracked customization object, exposing some
' read-only display values and a set of editable header fields. Every property setter goes through
' the reflection-based SetValue. SetValue checks that the name exists on the DTO type and is in
' the static editable list, then writes into InternalDTO and raises the base class ValueChanged
' and NotifyPropertyChanged. ConversionQuantity is computed on each read rather than taken from
' the DTO. CommitChanges saves the info field given to the constructor through the base API, then
' passes the current DTO to UpdateCopy.
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Utils
Imports RnD.Customizations
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.Model.Belmebex

Public Class SpecificationBomHeader
    Inherits CustomizationObjectWithChangeTracking(Of BillOfMaterialHeaderDTO, RndvBomHeader)
    Implements IStandardCustomizationObject, ISpecificationBomHeader

    ''' <summary>
    ''' Cached DTO type that every reflection lookup below (GetProperty, IsNumericProperty,
    ''' IsNullableBoolProperty, IsValidProperty) runs against.
    ''' </summary>
    Private Shared mDTOType As Type = GetType(BillOfMaterialHeaderDTO)
    ''' <summary>
    ''' Whitelist checked by every SetValue overload: a name that exists on the DTO but is missing
    ''' here throws "is not editable". Names come from lambdas through GetPropertyName, so a renamed
    ''' DTO property stays in step at compile time. ConversionQuantity is listed, so its no-op UI
    ''' setter passes the check. MaterialValue, LocationDescription and the other read-only values
    ''' are not listed, so SetValue rejects them.
    ''' </summary>
    Private Shared mEditableProperties As List(Of String) = (New String() {
        GetPropertyName(Of BillOfMaterialHeaderDTO, Decimal?)(Function(x) x.BaseQuantity),
        GetPropertyName(Of BillOfMaterialHeaderDTO, Decimal?)(Function(x) x.MaxQuantity),
        GetPropertyName(Of BillOfMaterialHeaderDTO, Decimal?)(Function(x) x.MinQuantity),
        GetPropertyName(Of BillOfMaterialHeaderDTO, String)(Function(x) x.Unit),
        GetPropertyName(Of BillOfMaterialHeaderDTO, Decimal?)(Function(x) x.ConversionFactor),
        GetPropertyName(Of BillOfMaterialHeaderDTO, Decimal?)(Function(x) x.ConversionQuantity),
        GetPropertyName(Of BillOfMaterialHeaderDTO, String)(Function(x) x.ToUnit),
        GetPropertyName(Of BillOfMaterialHeaderDTO, String)(Function(x) x.CalculationFlag),
        GetPropertyName(Of BillOfMaterialHeaderDTO, Decimal?)(Function(x) x.Alternative),
        GetPropertyName(Of BillOfMaterialHeaderDTO, Decimal?)(Function(x) x.Location),
        GetPropertyName(Of BillOfMaterialHeaderDTO, Decimal?)(Function(x) x.BomUsage),
        GetPropertyName(Of BillOfMaterialHeaderDTO, String)(Function(x) x.Description)
    }).ToList()

    ''' <summary>
    ''' Supplied by the constructor and only used in CommitChanges, where it is handed to the API to
    ''' be saved.
    ''' </summary>
    Private mInfoField As IInfoField

#Region "PROPERTIES"
    ''' <summary>
    ''' This and the next read-only properties pass straight through to InternalDTO and have no
    ''' setter, so their values change only if the DTO itself changes.
    ''' </summary>
    Public ReadOnly Property MaterialValue As String Implements ISpecificationBomHeader.MaterialValue
        Get
            Return Me.InternalDTO.MaterialValue
        End Get
    End Property

    Public ReadOnly Property LocationDescription As String Implements ISpecificationBomHeader.LocationDescription
        Get
            Return Me.InternalDTO.LocationDescription
        End Get
    End Property

    Public ReadOnly Property PlannedEffectiveDate As DateTimeOffset? Implements ISpecificationBomHeader.PlannedEffectiveDate
        Get
            Return Me.InternalDTO.PlannedEffectiveDate
        End Get
    End Property

    Public ReadOnly Property EnableEditing As Boolean Implements ISpecificationBomHeader.EnableEditing
        Get
            Return Me.InternalDTO.EnableEditing
        End Get
    End Property

    Public ReadOnly Property GridHeight As Decimal Implements ISpecificationBomHeader.GridHeight
        Get
            Return Me.InternalDTO.GridHeight
        End Get
    End Property

    Public ReadOnly Property BomUsageDescription As String Implements ISpecificationBomHeader.BomUsageDescription
        Get
            Return Me.InternalDTO.BomUsageDescription
        End Get
    End Property

    ''' <summary>
    ''' The getter never reads the DTO's stored ConversionQuantity, so a value written through the
    ''' setter is not returned by it.
    ''' </summary>
    Public Property ConversionQuantity As Decimal? Implements ISpecificationBomHeader.ConversionQuantity
        Get
            Dim baseQty As Decimal? = Me.InternalDTO.BaseQuantity
            Dim conversionFactor As Decimal? = Me.InternalDTO.ConversionFactor

            ' The product is returned only when both inputs are present. For example, BaseQuantity
            ' 10 and ConversionFactor 2.5 give 25, while BaseQuantity 10 with no factor gives
            ' Nothing.
            If baseQty.HasValue And conversionFactor.HasValue Then
                Return baseQty * conversionFactor

            End If

            Return Nothing
        End Get
        Set(ByVal value As Decimal?)
            'this doesn't do anything but is required by the UI
            SetValue(value, Nothing, GetPropertyName(Of BillOfMaterialHeaderDTO, Decimal?)(Function(x) x.ConversionQuantity))
        End Set
    End Property

#Region "SURROGATE COMPOSITE KEY PROPERTIES: FOR STANDARD CUST DEVELOPERS"
    ''' <summary>
    ''' These three setters use the same whitelist and notification path as the other numeric
    ''' fields, so a change is tracked like any other edit.
    ''' </summary>
    Public Property Location As Decimal? Implements ISpecificationBomHeader.Location
        Get
            Return Me.InternalDTO.Location
        End Get
        Set(ByVal value As Decimal?)
            SetValue(value, Nothing, GetPropertyName(Of BillOfMaterialHeaderDTO, Decimal?)(Function(x) x.Location))
        End Set
    End Property

    Public Property Alternative As Decimal? Implements ISpecificationBomHeader.Alternative
        Get
            Return Me.InternalDTO.Alternative
        End Get
        Set(ByVal value As Decimal?)
            SetValue(value, Nothing, GetPropertyName(Of BillOfMaterialHeaderDTO, Decimal?)(Function(x) x.Alternative))
        End Set
    End Property

    Public Property BomUsage As Decimal? Implements ISpecificationBomHeader.BomUsage
        Get
            Return Me.InternalDTO.BomUsage
        End Get
        Set(ByVal value As Decimal?)
            SetValue(value, Nothing, GetPropertyName(Of BillOfMaterialHeaderDTO, Decimal?)(Function(x) x.BomUsage))
        End Set
    End Property
#End Region

    ''' <summary>
    ''' String properties pass Nothing as the numeric argument and the text as the string argument,
    ''' which sends SetValue into its non-numeric branch.
    ''' </summary>
    Public Property Description As String Implements ISpecificationBomHeader.Description
        Get
            Return Me.InternalDTO.Description
        End Get
        Set(ByVal value As String)
            SetValue(Nothing, value, GetPropertyName(Of BillOfMaterialHeaderDTO, String)(Function(x) x.Description))
        End Set
    End Property

    Public Property MinQuantity As Decimal? Implements ISpecificationBomHeader.MinQuantity
        Get
            Return Me.InternalDTO.MinQuantity
        End Get
        Set(ByVal value As Decimal?)
            SetValue(value, Nothing, GetPropertyName(Of BillOfMaterialHeaderDTO, Decimal?)(Function(x) x.MinQuantity))
        End Set
    End Property

    Public Property MaxQuantity As Decimal? Implements ISpecificationBomHeader.MaxQuantity
        Get
            Return Me.InternalDTO.MaxQuantity
        End Get
        Set(ByVal value As Decimal?)
            SetValue(value, Nothing, GetPropertyName(Of BillOfMaterialHeaderDTO, Decimal?)(Function(x) x.MaxQuantity))
        End Set
    End Property

    Public Property BaseQuantity As Decimal? Implements ISpecificationBomHeader.BaseQuantity
        Get
            Return Me.InternalDTO.BaseQuantity
        End Get
        Set(ByVal value As Decimal?)
            SetValue(value, Nothing, GetPropertyName(Of BillOfMaterialHeaderDTO, Decimal?)(Function(x) x.BaseQuantity))
        End Set
    End Property

    Public Property Unit As String Implements ISpecificationBomHeader.Unit
        Get
            Return Me.InternalDTO.Unit
        End Get
        Set(ByVal value As String)
            SetValue(Nothing, value, GetPropertyName(Of BillOfMaterialHeaderDTO, String)(Function(x) x.Unit))
        End Set
    End Property

    Public Property ConversionFactor As Decimal? Implements ISpecificationBomHeader.ConversionFactor
        Get
            Return Me.InternalDTO.ConversionFactor
        End Get
        Set(ByVal value As Decimal?)
            SetValue(value, Nothing, GetPropertyName(Of BillOfMaterialHeaderDTO, Decimal?)(Function(x) x.ConversionFactor))
        End Set
    End Property

    Public Property ToUnit As String Implements ISpecificationBomHeader.ToUnit
        Get
            Return Me.InternalDTO.ToUnit
        End Get
        Set(ByVal value As String)
            SetValue(Nothing, value, GetPropertyName(Of BillOfMaterialHeaderDTO, String)(Function(x) x.ToUnit))
        End Set
    End Property

    Public Property CalculationFlag As String Implements ISpecificationBomHeader.CalculationFlag
        Get
            Return Me.InternalDTO.CalculationFlag
        End Get
        Set(ByVal value As String)
            SetValue(Nothing, value, GetPropertyName(Of BillOfMaterialHeaderDTO, String)(Function(x) x.CalculationFlag))
        End Set
    End Property

#End Region

#Region "SetValue"

    ''' <summary>
    ''' Checks run in a fixed order: an unknown name throws "not available on header" before the
    ''' editable check is reached. After that, the DTO property's declared type picks the branch,
    ''' not which argument was filled.
    ''' </summary>
    Public Sub SetValue(ByVal aNumericValue As Decimal?, ByVal aStringValue As String, ByVal aPropertyName As String) Implements ISpecificationBomHeader.SetValue
        If IsValidProperty(aPropertyName) Then
            If Not mEditableProperties.Contains(aPropertyName) Then Throw New Exception((String.Format("Property {0} is not editable!", aPropertyName)))

            ' True only when the DTO property is declared exactly as Decimal?. Any other type,
            ' including a plain Decimal, falls through to the reflection write in the Else branch.
            If IsNumericProperty(aPropertyName) Then
                'set value and notify property change
                GetProperty(aPropertyName).SetValue(MyBase.InternalDTO, aNumericValue)
                MyBase.ValueChanged(aPropertyName, aNumericValue) 'notify interested parties
            Else
                'set value and notify property change

                Dim pi As Reflection.PropertyInfo = GetProperty(aPropertyName)
                If aStringValue Is Nothing Then
                    ' A missing string falls back to the numeric argument as text. For example,
                    ' SetValue(3D, Nothing, "Unit") stores "3", and SetValue(Nothing, Nothing,
                    ' "Unit") stores Nothing.
                    pi.SetValue(MyBase.InternalDTO, If(aNumericValue.HasValue, aNumericValue.Value.ToString, Nothing))
                Else
                    pi.SetValue(MyBase.InternalDTO, aStringValue)
                End If
                ' The value is read back from the DTO after the write, so listeners receive what
                ' was actually stored rather than the raw arguments.
                MyBase.ValueChanged(aPropertyName, pi.GetValue(MyBase.InternalDTO)) 'notify interested parties

            End If

            ' Runs after ValueChanged in both branches, so per-field listeners are told before the
            ' general change notification fires.
            MyBase.NotifyPropertyChanged()
        Else
            Throw New Exception(String.Format("Property {0} not available on header", aPropertyName))
        End If
    End Sub

    ''' <summary>
    ''' Uses the same existence and editable checks as the other overload. If the property is not
    ''' declared as NullableBool, the call returns without writing and without raising any
    ''' notification.
    ''' </summary>
    Public Sub SetValue(ByVal aBoolValue As Boolean, ByVal aPropertyName As String) Implements ISpecificationBomHeader.SetValue
        If IsValidProperty(aPropertyName) Then
            If Not mEditableProperties.Contains(aPropertyName) Then Throw New Exception(String.Format("Property {0} is not editable!", aPropertyName))

            If IsNullableBoolProperty(aPropertyName) Then
                'set value and notify property change
                Dim pi As Reflection.PropertyInfo = GetProperty(aPropertyName)
                pi.SetValue(MyBase.InternalDTO, aBoolValue)
                MyBase.ValueChanged(aPropertyName, pi.GetValue(MyBase.InternalDTO)) 'notify interested parties
                MyBase.NotifyPropertyChanged()

            End If
        Else
            Throw New Exception(String.Format("Property {0} not available on cell", aPropertyName))
        End If

    End Sub

    ''' <summary>
    ''' Uses the same existence and editable checks. It writes only when the NullableBool type check
    ''' below succeeds; otherwise it returns with no change and no notification.
    ''' </summary>
    Public Sub SetValue(ByVal aDateTimeValue As DateTimeOffset?, ByVal aPropertyName As String) Implements ISpecificationBomHeader.SetValue
        If IsValidProperty(aPropertyName) Then
            If Not mEditableProperties.Contains(aPropertyName) Then Throw New Exception(String.Format("Property {0} is not editable!", aPropertyName))

            If IsNullableBoolProperty(aPropertyName) Then
                'set value and notify property change
                Dim pi As Reflection.PropertyInfo = GetProperty(aPropertyName)
                pi.SetValue(MyBase.InternalDTO, aDateTimeValue)
                MyBase.ValueChanged(aPropertyName, pi.GetValue(MyBase.InternalDTO)) 'notify interested parties
                MyBase.NotifyPropertyChanged()

            End If
        Else
            ' The error text says "cell" where the first overload says "header", so code that
            ' matches on the message sees different strings for the same failure.
            Throw New Exception(String.Format("Property {0} not available on cell", aPropertyName))
        End If

    End Sub

    ''' <summary>
    ''' Type.GetProperty finds public properties by exact, case-sensitive name and returns Nothing
    ''' when none matches. IsValidProperty relies on that Nothing result.
    ''' </summary>
    Private Function GetProperty(ByVal aPropertyName As String) As Reflection.PropertyInfo
        Return mDTOType.GetProperty(aPropertyName)
    End Function

    ''' <summary>
    ''' The Type.GetProperty overload that takes a return type only matches when the declared type
    ''' equals the one given.
    ''' </summary>
    Private Function IsNumericProperty(ByVal aPropertyName As String) As Boolean
        Return mDTOType.GetProperty(aPropertyName, GetType(Decimal?)) IsNot Nothing
    End Function

    ''' <summary>
    ''' Same exact-type match as IsNumericProperty, here against NullableBool. It gates the writes
    ''' in the Boolean and DateTimeOffset overloads.
    ''' </summary>
    Private Function IsNullableBoolProperty(ByVal aPropertyName As String) As Boolean
        Return mDTOType.GetProperty(aPropertyName, GetType(NullableBool)) IsNot Nothing
    End Function

    ''' <summary>
    ''' Existence check only; it does not look at whether the property is editable or at its type.
    ''' </summary>
    Private Function IsValidProperty(ByVal aProperty As String) As Boolean
        Return mDTOType.GetProperty(aProperty) IsNot Nothing
    End Function

    ''' <summary>
    ''' The info field is saved first. If SaveInfoField throws, UpdateCopy is never reached, so the
    ''' stored copy still holds the earlier values.
    ''' </summary>
    Friend Overrides Sub CommitChanges()
        MyBase.InstanceAPI.SaveInfoField(mInfoField)

        'save cell copy values
        UpdateCopy(Me.InternalDTO)

    End Sub

#End Region

    ''' <summary>
    ''' The DTO and API go to the base class, which exposes them as InternalDTO and InstanceAPI. The
    ''' info field is kept only for CommitChanges.
    ''' </summary>
    Public Sub New(ByVal aBomItemDTO As BillOfMaterialHeaderDTO, ByVal aInfoField As IInfoField, ByVal aApi As API.IAPI)
        MyBase.New(aBomItemDTO, aApi)
        mInfoField = aInfoField

    End Sub
End Class
