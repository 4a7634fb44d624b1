' Describes the columns of a read-only layout over ParameterHeaderDTO rows for sample parameter
' specifications. The layout offers one standard-property column for the parameter's unit plus
' fifteen specification columns, which are five spec-set values each repeated for the selectors
' "a", "b" and "c". The column metadata and the column options are both built on first read and
' then kept in fields this class uses but does not declare, so later reads return the same
' instances. The session given to the constructor is only passed on to GenericLayoutConfiguration.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Namespace Layout
  ''' <summary>
  ''' The layout cannot be edited and has no default sort, and only its standard-property columns,
  ''' here just the unit, are offered sorting and filtering.
  ''' </summary>
  Public Class SampleParameterSpecificationsLayoutConfiguration
    Inherits GenericLayoutConfiguration(Of ParameterHeaderDTO)


#Region " Constants "

    ''' <summary>
    ''' The column names: the parameter's unit and the limit values of its spec sets.
    ''' </summary>
    Private Const UNIT_PROP As String = NameOf(ParameterHeaderDTO.Unit)
    ''' <summary>
    ''' NameOf yields only the member name, for example "Target" for SpecSetDTO.Target, so these
    ''' strings follow a rename of the DTO properties; each one serves as both the column name and
    ''' the ColumnTypeSelector in the metadata below.
    ''' </summary>
    Private Const TARGET_PROP As String = NameOf(SpecSetDTO.Target)
    Private Const LOW_LIMIT_PROP As String = NameOf(SpecSetDTO.LowLimit)
    Private Const HIGH_LIMIT_PROP As String = NameOf(SpecSetDTO.HighLimit)
    Private Const LOW_SPEC_PROP As String = NameOf(SpecSetDTO.LowSpec)
    Private Const HIGH_SPEC_PROP As String = NameOf(SpecSetDTO.HighSpec)

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Creates a new instance of the layout provider for Sample Parameters Specifications.
    ''' </summary>
    ''' <param name="aSession"></param>
    Public Sub New(ByVal aSession As ISession(Of Global.RnD.Model.EF.RnDConnection))
      MyBase.New(aSession)
    End Sub

#End Region

#Region " Properties "

    ''' <inheritdoc />
    Public Overrides ReadOnly Property LayoutType As LayoutType = LayoutType.SampleParameterSpecifications

    ''' <inheritdoc />
    Public Overrides ReadOnly Property Editable As Boolean = False

    ''' <inheritdoc />
    Public Overrides ReadOnly Property HasDefaultSort As Boolean = False

#End Region

    ''' <summary>
    ''' Callers get the cached dictionary itself, not a copy, so a change made to it is seen by
    ''' every later read on this instance.
    ''' </summary>
    Public Overrides ReadOnly Property SupportedColumnOptions As Dictionary(Of AssignableToLayout, ColumnConfigurationOption())
      Get
        ' The dictionary is built on first access and kept for the life of the instance. Only the
        ' AssignableToLayout.StandardProperty key gets an entry, so any other key has no options here.
        If mSupportedColumnOptions Is Nothing Then
          mSupportedColumnOptions = New Dictionary(Of AssignableToLayout, ColumnConfigurationOption())
          mSupportedColumnOptions.Add(AssignableToLayout.StandardProperty,
                                      {ColumnConfigurationOption.Sort, ColumnConfigurationOption.Filterable}.ToArray)
        End If
        Return mSupportedColumnOptions
      End Get
    End Property

    ''' <summary>
    ''' Column metadata for the layout, cached after the first read in the same way as
    ''' SupportedColumnOptions.
    ''' </summary>
    Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)
      Get
        If mPropertyMetadata Is Nothing Then
          ' The unit entry is a String standard property under the AnyTp column id, and every
          ' other entry is a Double specification value under SpTp. Each name appears three times,
          ' so a column is told apart only by its ColumnTypeSelector together with its
          ' ColumnIdSelector: the three Target entries differ only in "a", "b" and "c", while
          ' Target with "b" and LowLimit with "b" share "b" but differ in type selector. The list
          ' holds 1 + 5 × 3 = 16 entries, none of them mandatory.
          mPropertyMetadata = New List(Of PropertyMetadataDTO) From {
            New PropertyMetadataDTO With {.Name = UNIT_PROP, .Type = GetType(String).Name, .ColumnType = LayoutColumnType.StandardProperty.GetDescription, .ColumnId = LayoutColumnId.AnyTp.GetDescription, .Mandatory = False},
            New PropertyMetadataDTO With {.Name = TARGET_PROP, .Type = GetType(Double).Name, .ColumnType = LayoutColumnType.Specification.GetDescription, .ColumnId = LayoutColumnId.SpTp.GetDescription, .ColumnIdSelector = "a", .ColumnTypeSelector = TARGET_PROP, .Mandatory = False},
            New PropertyMetadataDTO With {.Name = TARGET_PROP, .Type = GetType(Double).Name, .ColumnType = LayoutColumnType.Specification.GetDescription, .ColumnId = LayoutColumnId.SpTp.GetDescription, .ColumnIdSelector = "b", .ColumnTypeSelector = TARGET_PROP, .Mandatory = False},
            New PropertyMetadataDTO With {.Name = TARGET_PROP, .Type = GetType(Double).Name, .ColumnType = LayoutColumnType.Specification.GetDescription, .ColumnId = LayoutColumnId.SpTp.GetDescription, .ColumnIdSelector = "c", .ColumnTypeSelector = TARGET_PROP, .Mandatory = False},
            New PropertyMetadataDTO With {.Name = LOW_LIMIT_PROP, .Type = GetType(Double).Name, .ColumnType = LayoutColumnType.Specification.GetDescription, .ColumnId = LayoutColumnId.SpTp.GetDescription, .ColumnIdSelector = "a", .ColumnTypeSelector = LOW_LIMIT_PROP, .Mandatory = False},
            New PropertyMetadataDTO With {.Name = LOW_LIMIT_PROP, .Type = GetType(Double).Name, .ColumnType = LayoutColumnType.Specification.GetDescription, .ColumnId = LayoutColumnId.SpTp.GetDescription, .ColumnIdSelector = "b", .ColumnTypeSelector = LOW_LIMIT_PROP, .Mandatory = False},
            New PropertyMetadataDTO With {.Name = LOW_LIMIT_PROP, .Type = GetType(Double).Name, .ColumnType = LayoutColumnType.Specification.GetDescription, .ColumnId = LayoutColumnId.SpTp.GetDescription, .ColumnIdSelector = "c", .ColumnTypeSelector = LOW_LIMIT_PROP, .Mandatory = False},
            New PropertyMetadataDTO With {.Name = HIGH_LIMIT_PROP, .Type = GetType(Double).Name, .ColumnType = LayoutColumnType.Specification.GetDescription, .ColumnId = LayoutColumnId.SpTp.GetDescription, .ColumnIdSelector = "a", .ColumnTypeSelector = HIGH_LIMIT_PROP, .Mandatory = False},
            New PropertyMetadataDTO With {.Name = HIGH_LIMIT_PROP, .Type = GetType(Double).Name, .ColumnType = LayoutColumnType.Specification.GetDescription, .ColumnId = LayoutColumnId.SpTp.GetDescription, .ColumnIdSelector = "b", .ColumnTypeSelector = HIGH_LIMIT_PROP, .Mandatory = False},
            New PropertyMetadataDTO With {.Name = HIGH_LIMIT_PROP, .Type = GetType(Double).Name, .ColumnType = LayoutColumnType.Specification.GetDescription, .ColumnId = LayoutColumnId.SpTp.GetDescription, .ColumnIdSelector = "c", .ColumnTypeSelector = HIGH_LIMIT_PROP, .Mandatory = False},
            New PropertyMetadataDTO With {.Name = LOW_SPEC_PROP, .Type = GetType(Double).Name, .ColumnType = LayoutColumnType.Specification.GetDescription, .ColumnId = LayoutColumnId.SpTp.GetDescription, .ColumnIdSelector = "a", .ColumnTypeSelector = LOW_SPEC_PROP, .Mandatory = False},
            New PropertyMetadataDTO With {.Name = LOW_SPEC_PROP, .Type = GetType(Double).Name, .ColumnType = LayoutColumnType.Specification.GetDescription, .ColumnId = LayoutColumnId.SpTp.GetDescription, .ColumnIdSelector = "b", .ColumnTypeSelector = LOW_SPEC_PROP, .Mandatory = False},
            New PropertyMetadataDTO With {.Name = LOW_SPEC_PROP, .Type = GetType(Double).Name, .ColumnType = LayoutColumnType.Specification.GetDescription, .ColumnId = LayoutColumnId.SpTp.GetDescription, .ColumnIdSelector = "c", .ColumnTypeSelector = LOW_SPEC_PROP, .Mandatory = False},
            New PropertyMetadataDTO With {.Name = HIGH_SPEC_PROP, .Type = GetType(Double).Name, .ColumnType = LayoutColumnType.Specification.GetDescription, .ColumnId = LayoutColumnId.SpTp.GetDescription, .ColumnIdSelector = "a", .ColumnTypeSelector = HIGH_SPEC_PROP, .Mandatory = False},
            New PropertyMetadataDTO With {.Name = HIGH_SPEC_PROP, .Type = GetType(Double).Name, .ColumnType = LayoutColumnType.Specification.GetDescription, .ColumnId = LayoutColumnId.SpTp.GetDescription, .ColumnIdSelector = "b", .ColumnTypeSelector = HIGH_SPEC_PROP, .Mandatory = False},
            New PropertyMetadataDTO With {.Name = HIGH_SPEC_PROP, .Type = GetType(Double).Name, .ColumnType = LayoutColumnType.Specification.GetDescription, .ColumnId = LayoutColumnId.SpTp.GetDescription, .ColumnIdSelector = "c", .ColumnTypeSelector = HIGH_SPEC_PROP, .Mandatory = False}}
        End If
        ' Callers receive the cached list itself, so changes to it persist for this instance.
        Return mPropertyMetadata

      End Get
    End Property

  End Class

End Namespace
