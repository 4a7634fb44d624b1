' Sets up a read-only pivot-table layout over parameter headers whose columns are attributes. It
' reports the layout type, turns off editing and default sorting, and lists both pivot-table
' targets with no column options. Attribute column metadata is built on each call from the active
' attribute headers, one optional column per attribute. The fixed property metadata list stays
' empty.
Imports RnD.BusinessLayer.Interfaces.Layout
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Enums

Namespace Layout

  Public Class PivotTableParameterAttributesLayoutConfiguration
    Inherits GenericLayoutConfiguration(Of ParameterHeaderDTO)
    Implements IHasAttributesInLayout

    Public Sub New(aSession As Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
      MyBase.New(aSession)
    End Sub

    Public Overrides ReadOnly Property LayoutType As RnD.Common.Enums.LayoutType
      Get
        Return LayoutType.PivotTableParameterAttributes
      End Get
    End Property

    Public Overrides ReadOnly Property Editable As Boolean
      Get
        Return False
      End Get
    End Property

    Public Overrides ReadOnly Property HasDefaultSort As Boolean
      Get
        Return False
      End Get
    End Property

    Public Overrides ReadOnly Property SupportedColumnOptions As System.Collections.Generic.Dictionary(Of AssignableToLayout, ColumnConfigurationOption())
      Get
        ' Built on the first read and cached in the inherited field. Later reads return the same
        ' dictionary instance, so any change a caller makes to it is seen by every later caller.
        If mSupportedColumnOptions Is Nothing Then
          mSupportedColumnOptions = New Dictionary(Of AssignableToLayout, ColumnConfigurationOption())
          ' Both pivot targets are keys, each with an empty option array.
          mSupportedColumnOptions.Add(AssignableToLayout.PivotTable, Enumerable.Empty(Of ColumnConfigurationOption).ToArray())
          mSupportedColumnOptions.Add(AssignableToLayout.PivotTableXLSXLayout, Enumerable.Empty(Of ColumnConfigurationOption).ToArray())
        End If
        Return mSupportedColumnOptions
      End Get
    End Property

    Public ReadOnly Property AttributeTypes As LayoutAttributes() Implements IHasAttributesInLayout.AttributeTypes
      Get
        Return {LayoutAttributes.Any}
      End Get
    End Property

    Public Function GetAttributesMetadata() As IQueryable(Of RnD.BusinessLayer.Interfaces.Model.PropertyMetadataDTO) Implements IHasAttributesInLayout.GetAttributesMetadata
      ' Each active header becomes one entry. ColumnTypeSelector holds its ID as text, so ID 7
      ' gives "7". Each ID must be set, because .Value is read.
      Dim activeAttributes As List(Of AttributeDTO) = Attributes.GetActiveHeaders.ToList
      Dim metadata As List(Of PropertyMetadataDTO) = activeAttributes.
          Select(Function(activeAttr) New PropertyMetadataDTO With _
              {
                .Name = activeAttr.ShortDescription,
                .Type = "Attribute",
                .Mandatory = False,
                .ColumnId = LayoutColumnId.AnyTp.GetDescription,
                .ColumnType = LayoutColumnType.Attribute.GetDescription,
                .ColumnTypeSelector = CStr(activeAttr.ID.Value)
              }).ToList
      ' Sequences are checked and updated with the flag True on the finished list, before it is
      ' returned as an in-memory queryable.
      SequenceCalculator.VerifyAndUpdateSequences(metadata.AsEnumerable, True)
      Return metadata.AsQueryable
    End Function

    Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)
      Get
        ' Created empty on first read and never filled here, so all columns come from the
        ' attribute metadata.
        If mPropertyMetadata Is Nothing Then
          mPropertyMetadata = New List(Of PropertyMetadataDTO)
        End If
        Return mPropertyMetadata
      End Get
    End Property
  End Class

End Namespace
