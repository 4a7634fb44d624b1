' Wraps a parameter specification DTO as an editable, change-tracked model object that belongs to
' an info field. Read-only properties read straight from the DTO. Every setter goes through
' SetValue, which uses reflection to check the property name against a fixed list built in the
' shared constructor before writing to the DTO. Numeric setters first format the number with the
' current Format through the API's value formatter, so each Double property and its
' String-prefixed twin are written together. Attribute wrappers are built once on first read,
' PropagateAPI passes a new API only to wrappers already built, and CommitChanges saves the parent
' info field before refreshing the base copy.
Imports RnD.Common
Imports RnD.API
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Model
  Public Class ParameterSpecification
    Inherits CustomizationObjectWithChangeTracking(Of ParameterPPSGFullDTO, EF.RndvSpIiPpsgRow)
    Implements IParameterSpecification, IStandardCustomizationObject, IHasInternalDTO(Of ParameterPPSGFullDTO), IHasParent(Of IInfoField)

#Region "Dependencies"
    Dim mInfoField As IInfoField 'Ref is tricky here. Do not make Weak otherwise object without refs can be collected while InstanceAPi has hard ref.
    ''' <summary>
    ''' Cached attribute wrappers; stays Nothing until Attributes is first read, so PropagateAPI has
    ''' nothing to update before that.
    ''' </summary>
    Private mAttributes As IReadOnlyCollection(Of IAttribute) = Nothing
    ''' <summary>
    ''' Type used for every reflection lookup in SetValue, GetProperty, IsNumericProperty and
    ''' IsValidProperty; assigned once in the shared constructor.
    ''' </summary>
    Private Shared ReadOnly mDTOType As Type
    ''' <summary>
    ''' Names SetValue accepts; any other name, including ID, Sequence and the String-prefixed
    ''' twins, is rejected with an exception.
    ''' </summary>
    Private Shared ReadOnly mEditableProperties As List(Of String)
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="aParameterSpecificationDTO">ParameterSpecificationDTO</param>
    ''' <param name="aInfoField">InfoField</param>
    ''' <param name="aApi">IAPI</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal aParameterSpecificationDTO As ParameterPPSGFullDTO, ByVal aInfoField As IInfoField, ByVal aApi As IAPI)
      ' The parent info field is kept so CommitChanges can save it through InstanceAPI.
      MyBase.New(aParameterSpecificationDTO, aApi)
      mInfoField = aInfoField
    End Sub

    ''' <summary>
    ''' Leaves mInfoField as Nothing until the Parent setter assigns it; CommitChanges passes
    ''' mInfoField as it stands.
    ''' </summary>
    Public Sub New(ByVal aParameterSpecificationDTO As ParameterPPSGFullDTO, ByVal aApi As IAPI)
      MyBase.New(aParameterSpecificationDTO, aApi)
    End Sub
#End Region

#Region "Public definitions"
    ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute) Implements IParameterSpecification.Attributes
      Get
        ' Built once and then reused, so later changes to the DTO's attribute collection are not
        ' reflected in the returned wrappers.
        If mAttributes Is Nothing Then
          InternalDTO.Attributes = InternalDTO.Attributes.ToList() 'for triggering attributes.
          ' The wrappers receive Me as owner and the current API; PropagateAPI later updates that
          ' API on exactly these instances.
          mAttributes = Utilities.WrapperConverter.GetParameterSpecAttributes(InternalDTO.Attributes, API, Me)
        End If
        Return mAttributes
      End Get
    End Property

    ''' <summary>
    ''' This and the following read-only properties only read the DTO; none of them is in
    ''' mEditableProperties, so SetValue refuses them as well.
    ''' </summary>
    ReadOnly Property ID As Decimal? Implements IParameterSpecification.ID
      Get
        Return InternalDTO.ID
      End Get
    End Property

    ReadOnly Property Sequence As Decimal Implements IParameterSpecification.Sequence
      Get
        Return InternalDTO.Sequence
      End Get
    End Property

    ReadOnly Property ParameterDefinition As Decimal? Implements IParameterSpecification.ParameterDefinition
      Get
        Return InternalDTO.ParameterDefinition
      End Get
    End Property

    ReadOnly Property ParameterDefinitionVersion As Decimal? Implements IParameterSpecification.ParameterDefinitionVersion
      Get
        Return InternalDTO.ParameterDefinitionVersion
      End Get
    End Property

    ReadOnly Property InfoCard As Decimal Implements IParameterSpecification.InfoCard
      Get
        Return InternalDTO.InfoCard
      End Get
    End Property

    ReadOnly Property InfoCardNode As Decimal Implements IParameterSpecification.InfoCardNode
      Get
        Return InternalDTO.InfoCardNode
      End Get
    End Property

    ReadOnly Property InfoFieldNode As Decimal Implements IParameterSpecification.InfoFieldNode
      Get
        Return InternalDTO.InfoFieldNode
      End Get
    End Property

    ReadOnly Property OrderNumber As Decimal Implements IParameterSpecification.OrderNumber
      Get
        Return InternalDTO.OrderNumber
      End Get
    End Property

    ReadOnly Property ShortDescription As String Implements IParameterSpecification.ShortDescription
      Get
        Return InternalDTO.ShortDescription
      End Get
    End Property

    ReadOnly Property Description As String Implements IParameterSpecification.Description
      Get
        Return InternalDTO.Description
      End Get
    End Property

    ''' <summary>
    ''' Returned as stored in the DTO with no conversion or range check.
    ''' </summary>
    ReadOnly Property FrequencyType As Enums.FrequencyType Implements IParameterSpecification.FrequencyType
      Get
        Return InternalDTO.FrequencyType
      End Get
    End Property

    ''' <summary>
    ''' The String* getters return the formatted text written by the matching numeric setter;
    ''' SetValue rejects these names directly, so they change only through that setter.
    ''' </summary>
    ReadOnly Property StringLowLimit As String Implements IParameterSpecification.StringLowLimit
      Get
        Return InternalDTO.StringLowLimit
      End Get
    End Property

    ReadOnly Property StringHighLimit As String Implements IParameterSpecification.StringHighLimit
      Get
        Return InternalDTO.StringHighLimit
      End Get
    End Property

    ReadOnly Property StringLowSpec As String Implements IParameterSpecification.StringLowSpec
      Get
        Return InternalDTO.StringLowSpec
      End Get
    End Property

    ReadOnly Property StringHighSpec As String Implements IParameterSpecification.StringHighSpec
      Get
        Return InternalDTO.StringHighSpec
      End Get
    End Property

    ReadOnly Property StringLowDeviation As String Implements IParameterSpecification.StringLowDeviation
      Get
        Return InternalDTO.StringLowDeviation
      End Get
    End Property

    ReadOnly Property StringHighDeviation As String Implements IParameterSpecification.StringHighDeviation
      Get
        Return InternalDTO.StringHighDeviation
      End Get
    End Property

    ReadOnly Property StringTarget As String Implements IParameterSpecification.StringTarget
      Get
        Return InternalDTO.StringTarget
      End Get
    End Property

    ''' <summary>
    ''' Format is read by the numeric setters at the time they run; changing it does not reformat
    ''' strings that are already stored.
    ''' </summary>
    Property Format As String Implements IParameterSpecification.Format
      Get
        Return InternalDTO.Format
      End Get
      Set(ByVal value As String)
        SetValue(Nothing, value, Utils.GetPropertyName(Function(x As ParameterPPSGFullDTO) x.Format))
      End Set
    End Property

    ''' <summary>
    ''' Goes through the string branch of SetValue, so the text is stored unchanged.
    ''' </summary>
    Property ValueS As String Implements IParameterSpecification.ValueS
      Get
        Return InternalDTO.ValueS
      End Get
      Set(ByVal value As String)
        SetValue(Nothing, value, Utils.GetPropertyName(Function(x As ParameterPPSGFullDTO) x.ValueS))
      End Set
    End Property

    Property LowLimit As Double? Implements IParameterSpecification.LowLimit
      Get
        Return InternalDTO.LowLimit
      End Get
      Set(ByVal value As Double?)

        Dim aPropertyName = Utils.GetPropertyName(Function(x As ParameterPPSGFullDTO) x.LowLimit)
        ' The number is converted to Decimal with the invariant culture before being formatted
        ' with the current Format; the formatter's result decides whether StringLowLimit gets
        ' text.
        Dim aFV = API.ValueFormatter.FormatResult(If(value.HasValue, Convert.ToDecimal(value.Value, Globalization.CultureInfo.InvariantCulture), Nothing), Nothing, Format)
        ' Both checks are needed: an invalid format result, or an empty value, stores Nothing as
        ' the string twin, whatever the formatter returned, while the Double itself is still
        ' written.
        If aFV.IsValid AndAlso value.HasValue Then
          ' For example, SetValue(value, text, "LowLimit") writes StringLowLimit = text and
          ' LowLimit = value in one call.
          SetValue(value, aFV.StringValue, aPropertyName)
        Else
          SetValue(value, Nothing, aPropertyName)
        End If

      End Set
    End Property

    Property HighLimit As Double? Implements IParameterSpecification.HighLimit
      Get
        Return InternalDTO.HighLimit
      End Get
      Set(ByVal value As Double?)

        Dim aPropertyName = Utils.GetPropertyName(Function(x As ParameterPPSGFullDTO) x.HighLimit)
        ' Same formatting path as LowLimit, writing HighLimit and StringHighLimit.
        Dim aFV = API.ValueFormatter.FormatResult(If(value.HasValue, Convert.ToDecimal(value.Value, Globalization.CultureInfo.InvariantCulture), Nothing), Nothing, Format)
        If aFV.IsValid AndAlso value.HasValue Then
          SetValue(value, aFV.StringValue, aPropertyName)
        Else
          SetValue(value, Nothing, aPropertyName)
        End If

      End Set
    End Property

    Property LowSpec As Double? Implements IParameterSpecification.LowSpec
      Get
        Return InternalDTO.LowSpec
      End Get
      Set(ByVal value As Double?)

        Dim aPropertyName = Utils.GetPropertyName(Function(x As ParameterPPSGFullDTO) x.LowSpec)
        ' Same formatting path as LowLimit, writing LowSpec and StringLowSpec.
        Dim aFV = API.ValueFormatter.FormatResult(If(value.HasValue, Convert.ToDecimal(value.Value, Globalization.CultureInfo.InvariantCulture), Nothing), Nothing, Format)
        If aFV.IsValid AndAlso value.HasValue Then
          SetValue(value, aFV.StringValue, aPropertyName)
        Else
          SetValue(value, Nothing, aPropertyName)
        End If

      End Set
    End Property

    Property HighSpec As Double? Implements IParameterSpecification.HighSpec
      Get
        Return InternalDTO.HighSpec
      End Get
      Set(ByVal value As Double?)

        Dim aPropertyName = Utils.GetPropertyName(Function(x As ParameterPPSGFullDTO) x.HighSpec)
        ' Same formatting path as LowLimit, writing HighSpec and StringHighSpec.
        Dim aFV = API.ValueFormatter.FormatResult(If(value.HasValue, Convert.ToDecimal(value.Value, Globalization.CultureInfo.InvariantCulture), Nothing), Nothing, Format)
        If aFV.IsValid AndAlso value.HasValue Then
          SetValue(value, aFV.StringValue, aPropertyName)
        Else
          SetValue(value, Nothing, aPropertyName)
        End If

      End Set
    End Property


    Property LowDeviation As Double? Implements IParameterSpecification.LowDeviation
      Get
        Return InternalDTO.LowDeviation
      End Get
      Set(ByVal value As Double?)

        Dim aPropertyName = Utils.GetPropertyName(Function(x As ParameterPPSGFullDTO) x.LowDeviation)
        ' Same formatting path as LowLimit, writing LowDeviation and StringLowDeviation.
        Dim aFV = API.ValueFormatter.FormatResult(If(value.HasValue, Convert.ToDecimal(value.Value, Globalization.CultureInfo.InvariantCulture), Nothing), Nothing, Format)
        If aFV.IsValid AndAlso value.HasValue Then
          SetValue(value, aFV.StringValue, aPropertyName)
        Else
          SetValue(value, Nothing, aPropertyName)
        End If

      End Set
    End Property

    Property HighDeviation As Double? Implements IParameterSpecification.HighDeviation
      Get
        Return InternalDTO.HighDeviation
      End Get
      Set(ByVal value As Double?)

        Dim aPropertyName = Utils.GetPropertyName(Function(x As ParameterPPSGFullDTO) x.HighDeviation)
        ' Same formatting path as LowLimit, writing HighDeviation and StringHighDeviation.
        Dim aFV = API.ValueFormatter.FormatResult(If(value.HasValue, Convert.ToDecimal(value.Value, Globalization.CultureInfo.InvariantCulture), Nothing), Nothing, Format)
        If aFV.IsValid AndAlso value.HasValue Then
          SetValue(value, aFV.StringValue, aPropertyName)
        Else
          SetValue(value, Nothing, aPropertyName)
        End If

      End Set
    End Property

    Property Target As Double? Implements IParameterSpecification.Target
      Get
        Return InternalDTO.Target
      End Get
      Set(ByVal value As Double?)

        Dim aPropertyName = Utils.GetPropertyName(Function(x As ParameterPPSGFullDTO) x.Target)
        ' Same formatting path as LowLimit, writing Target and StringTarget.
        Dim aFV = API.ValueFormatter.FormatResult(If(value.HasValue, Convert.ToDecimal(value.Value, Globalization.CultureInfo.InvariantCulture), Nothing), Nothing, Format)
        If aFV.IsValid AndAlso value.HasValue Then
          SetValue(value, aFV.StringValue, aPropertyName)
        Else
          SetValue(value, Nothing, aPropertyName)
        End If

      End Set
    End Property

    Property RelativeLowDeviation As String Implements IParameterSpecification.RelativeLowDeviation
      Get
        Return InternalDTO.RelativeLowDeviation
      End Get
      Set(ByVal value As String)
        ' Relative deviations are plain text and are not passed through the value formatter.
        SetValue(Nothing, value, Utils.GetPropertyName(Function(x As ParameterPPSGFullDTO) x.RelativeLowDeviation))
      End Set
    End Property

    Property RelativeHighDeviation As String Implements IParameterSpecification.RelativeHighDeviation
      Get
        Return InternalDTO.RelativeHighDeviation
      End Get
      Set(ByVal value As String)
        SetValue(Nothing, value, Utils.GetPropertyName(Function(x As ParameterPPSGFullDTO) x.RelativeHighDeviation))
      End Set
    End Property

    Property WarningLimit As String Implements IParameterSpecification.WarningLimit
      Get
        Return InternalDTO.WarningLimit
      End Get
      Set(ByVal value As String)
        ' The Warning* properties, like Unit below, are plain strings stored unchanged through the
        ' string branch of SetValue.
        SetValue(Nothing, value, Utils.GetPropertyName(Function(x As ParameterPPSGFullDTO) x.WarningLimit))
      End Set
    End Property

    Property WarningSpec As String Implements IParameterSpecification.WarningSpec
      Get
        Return InternalDTO.WarningSpec
      End Get
      Set(ByVal value As String)
        SetValue(Nothing, value, Utils.GetPropertyName(Function(x As ParameterPPSGFullDTO) x.WarningSpec))
      End Set
    End Property
    Property WarningTarget As String Implements IParameterSpecification.WarningTarget
      Get
        Return InternalDTO.WarningTarget
      End Get
      Set(ByVal value As String)
        SetValue(Nothing, value, Utils.GetPropertyName(Function(x As ParameterPPSGFullDTO) x.WarningTarget))
      End Set
    End Property
    Property Unit As String Implements IParameterSpecification.Unit
      Get
        Return InternalDTO.Unit
      End Get
      Set(ByVal value As String)
        SetValue(Nothing, value, Utils.GetPropertyName(Function(x As ParameterPPSGFullDTO) x.Unit))
      End Set
    End Property
    ''' <summary>
    ''' Single write path for every editable property. The name must first exist on mDTOType and
    ''' then appear in mEditableProperties, so there are two distinct exceptions for an unknown name
    ''' and a read-only name. After a successful write, change tracking and property-changed
    ''' notification run.
    ''' </summary>
    Public Overloads Sub SetValue(ByVal aValueF As Double?, ByVal aValueS As String, ByVal aPropertyName As String) Implements IParameterSpecification.SetValue
      If IsValidProperty(aPropertyName) Then
        If Not mEditableProperties.Contains(aPropertyName) Then
          Throw New Exception(String.Format("Property {0} is not editable!", aPropertyName))
        Else

          ' A name whose property is typed Double? is treated as a numeric pair. By naming
          ' convention the text goes into "String" plus the name, so a numeric property with no
          ' such twin would make GetProperty return Nothing here.
          If IsNumericProperty(aPropertyName) Then
            Dim aPropS = GetProperty("String" & aPropertyName)
            Dim aPropF = GetProperty(aPropertyName)
            aPropS.SetValue(InternalDTO, aValueS)
            aPropF.SetValue(InternalDTO, aValueF)
            ' Both members of the pair are reported to change tracking, string first, matching the
            ' order in which they were written.
            ValueChanged("String" & aPropertyName, aValueS)
            ValueChanged(aPropertyName, aValueF)
          Else
            Dim aProp = GetProperty(aPropertyName)
            ' For a non-numeric property, text wins. Only when no text is given is the number
            ' converted with Double.ToString, which uses the current culture, or Nothing is stored
            ' if there is no number.
            If aValueS Is Nothing Then
              aProp.SetValue(InternalDTO, If(aValueF.HasValue, aValueF.Value.ToString(), Nothing))
            Else
              aProp.SetValue(InternalDTO, aValueS)
            End If
            ' Reports the value actually read back from the DTO, so tracking sees what was stored
            ' rather than either argument.
            ValueChanged(aPropertyName, aProp.GetValue(InternalDTO))
          End If


          ' Raised only after the DTO and tracking are both updated, so listeners read consistent
          ' values.
          NotifyPropertyChanged()
        End If
      Else
        ' Thrown when the name is not a property of mDTOType at all, as distinct from the
        ' not-editable case above.
        Throw New Exception(String.Format("Property {0} not available on cell", aPropertyName))
      End If
    End Sub

    ''' <summary>
    ''' Looks up by name only, on mDTOType, and returns Nothing for an unknown name.
    ''' </summary>
    Private Function GetProperty(aPropertyName As String) As Reflection.PropertyInfo
      Return mDTOType.GetProperty(aPropertyName)
    End Function

    Private Function IsNumericProperty(aPropertyName As String) As Boolean
      ' The return-type filter makes this true only for properties declared as Double?; Double,
      ' Decimal? and String properties all count as non-numeric.
      Return mDTOType.GetProperty(aPropertyName, GetType(Double?)) IsNot Nothing
    End Function

    Private Function IsValidProperty(aProperty As String) As Boolean
      Return mDTOType.GetProperty(aProperty) IsNot Nothing
    End Function

    ''' <summary>
    ''' Re-exposes the base DTO under its concrete type for the interface and for the getters above.
    ''' </summary>
    Private ReadOnly Property InternalDTO As ParameterPPSGFullDTO Implements IHasInternalDTO(Of ParameterPPSGFullDTO).InternalDTO
      Get
        Return MyBase.InternalDTO
      End Get
    End Property
#End Region

#Region "Internal"
    ''' <summary>
    ''' Property indicating a ParameterSpecificationDTO Parent
    ''' </summary>
    ''' <value>IInfoField</value>
    ''' <returns>The InfoField as IInfoField</returns>
    ''' <remarks></remarks>
    Private Property Parent As IInfoField Implements IHasParent(Of IInfoField).Parent
      Get
        ' Backs the same field that CommitChanges saves, so assigning Parent changes which info
        ' field is persisted.
        Return mInfoField
      End Get
      Set(value As IInfoField)
        mInfoField = value
      End Set
    End Property

    Friend Overrides Sub CommitChanges()
      'Save infofield
      InstanceAPI.SaveInfoField(mInfoField)
      ' The info field is saved first; if that call throws, the base copy is not refreshed and the
      ' object keeps its pending changes.
      Me.UpdateCopy(InternalDTO) 'DB set.
    End Sub

    Protected Overloads Overrides Sub PropagateAPI(ByVal aApi As IAPI)
      ' Attributes that have not been wrapped yet are skipped; when they are built later, they
      ' take the API current at that time.
      If mAttributes IsNot Nothing Then
        For Each aAttribute In mAttributes
          aAttribute.SetAPIInstance(aApi)
        Next
      End If
    End Sub

#End Region

#Region "Static"
    Shared Sub New()
      ' Reflection and the editable list are based on the specification DTO type, while
      ' InternalDTO is the full DTO that the reflected setters write into.
      mDTOType = GetType(ParameterPPSGSpecificationDTO)
      ' Only these fifteen names may be set. The numeric ones among them also cause their
      ' String-prefixed twins to be written, even though the twins are not listed.
      mEditableProperties = New List(Of String) From {
        Utils.GetPropertyName(Function(x As ParameterPPSGSpecificationDTO) x.Unit),
        Utils.GetPropertyName(Function(x As ParameterPPSGSpecificationDTO) x.Format),
        Utils.GetPropertyName(Function(x As ParameterPPSGSpecificationDTO) x.ValueS),
        Utils.GetPropertyName(Function(x As ParameterPPSGSpecificationDTO) x.LowLimit),
        Utils.GetPropertyName(Function(x As ParameterPPSGSpecificationDTO) x.HighLimit),
        Utils.GetPropertyName(Function(x As ParameterPPSGSpecificationDTO) x.LowSpec),
        Utils.GetPropertyName(Function(x As ParameterPPSGSpecificationDTO) x.HighSpec),
        Utils.GetPropertyName(Function(x As ParameterPPSGSpecificationDTO) x.LowDeviation),
        Utils.GetPropertyName(Function(x As ParameterPPSGSpecificationDTO) x.HighDeviation),
        Utils.GetPropertyName(Function(x As ParameterPPSGSpecificationDTO) x.Target),
        Utils.GetPropertyName(Function(x As ParameterPPSGSpecificationDTO) x.RelativeLowDeviation),
        Utils.GetPropertyName(Function(x As ParameterPPSGSpecificationDTO) x.RelativeHighDeviation),
        Utils.GetPropertyName(Function(x As ParameterPPSGSpecificationDTO) x.WarningLimit),
        Utils.GetPropertyName(Function(x As ParameterPPSGSpecificationDTO) x.WarningSpec),
        Utils.GetPropertyName(Function(x As ParameterPPSGSpecificationDTO) x.WarningTarget)
      }

    End Sub
#End Region

  End Class
End Namespace
