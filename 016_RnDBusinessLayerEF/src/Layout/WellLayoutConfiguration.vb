' Builds the column metadata for a plate-well layout by borrowing standard property lists from
' other layout configurations and restamping them. Method, sample and well properties each come
' from a separate configuration object. Each entry gets its column id and column type overwritten,
' and the sequences are checked before the list is returned as a queryable. The well list also
' serves as this layout's own cached property metadata. It comes from a nested helper typed on
' WellDTO that declares just the row and column number.
Imports PostSharp.Patterns.Contracts
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Layout
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace Layout
  Public Class WellLayoutConfiguration
    Inherits GenericLayoutConfiguration(Of PlateHeaderDTO)
    Implements IHasMethodPropertiesInLayout
    Implements IHasSamplePropertiesInLayout
    Implements IHasWellPropertiesInLayout

    Public Sub New(aSession As ISession(Of RnDConnection))
      MyBase.New(aSession)
    End Sub

    Public Overrides ReadOnly Property LayoutType As LayoutType
      Get
        Return LayoutType.PlateWell
      End Get
    End Property

    Public Overrides ReadOnly Property Editable As Boolean
      Get
        Return True
      End Get
    End Property

    Public Overrides ReadOnly Property HasDefaultSort As Boolean
      Get
        Return False
      End Get
    End Property

    Public Function GetMethodProperties() As IQueryable(Of PropertyMetadataDTO) Implements IHasMethodPropertiesInLayout.GetMethodProperties
      ' A new method list configuration is created on each call, so its standard properties are
      ' re-read every time rather than cached here.
      Dim ls = (New MethodListLayoutConfiguration(Session)).GetStandardProperties.ToList
      For Each p In ls
        p.ColumnId = LayoutColumnId.MeTp.GetDescription
        p.ColumnType = LayoutColumnType.StandardProperty.GetDescription
        ' Every method property gets the same "~ANY~" selector, alongside the MeTp column id and
        ' the standard-property column type.
        p.ColumnIdSelector = "~ANY~"
      Next
      ' Sequences are verified only after all entries have been restamped, so the check sees the
      ' final column ids and types.
      SequenceCalculator.VerifyAndUpdateSequences(ls, True)
      Return ls.AsQueryable()
    End Function

    Public Function GetSampleProperties() As IQueryable(Of PropertyMetadataDTO) Implements IHasSamplePropertiesInLayout.GetSampleProperties
      'In this case, all the sample property metadata comes from SampleListLayoutConfiguration class
      Dim ls = (New SampleListLayoutConfiguration(Session)).GetStandardProperties.ToList
      For Each p In ls
        p.ColumnId = LayoutColumnId.ScTp.GetDescription
        p.ColumnType = LayoutColumnType.Sample.GetDescription
      Next
      SequenceCalculator.VerifyAndUpdateSequences(ls, True)
      Return ls.AsQueryable()
    End Function

    Public Function GetWellProperties() As IQueryable(Of PropertyMetadataDTO) Implements IHasWellPropertiesInLayout.GetWellProperties
      'In this case, all the well property metadata comes from WellDTO class
      Dim ls = (New WellLayoutConfigurationHelper(Session)).GetStandardProperties.ToList
      For Each p In ls
        ' Well properties share the ScTp column id with sample properties, so only the Well column
        ' type sets them apart.
        p.ColumnId = LayoutColumnId.ScTp.GetDescription
        p.ColumnType = LayoutColumnType.Well.GetDescription
      Next
      SequenceCalculator.VerifyAndUpdateSequences(ls, True)
      Return ls.AsQueryable()
    End Function

    Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)
      Get
        ' Built on first access from GetWellProperties, so this layout's own metadata is the
        ' restamped well list; later calls return that same list.
        If mPropertyMetadata Is Nothing Then
          mPropertyMetadata = GetWellProperties.ToList
        End If
        Return mPropertyMetadata
      End Get
    End Property

    ''' <summary>
    ''' Exists so that GetStandardProperties can run against WellDTO; only its property list is used
    ''' here, since reading its LayoutType throws.
    ''' </summary>
    Private Class WellLayoutConfigurationHelper
      Inherits GenericLayoutConfiguration(Of WellDTO)

      Public Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
      End Sub

      Public Overrides ReadOnly Property LayoutType As LayoutType
        Get
          Throw New NotImplementedException
        End Get
      End Property

      Public Overrides ReadOnly Property Editable As Boolean
        Get
          Return True
        End Get
      End Property

      Public Overrides ReadOnly Property HasDefaultSort As Boolean
        Get
          Return False
        End Get
      End Property

      Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)
        Get
          ' Lazily filled with two mandatory Well entries, row number then column number, both
          ' under the ScTp column id.
          If mPropertyMetadata Is Nothing Then
            mPropertyMetadata = New List(Of PropertyMetadataDTO)
            With mPropertyMetadata

              .Add(
              GetPropertyMetadata(Function() LayoutSource.RowNumber, LayoutColumnType.Well, LayoutColumnId.ScTp, Nothing, Nothing, IncludedInLayout.Mandatory, DisplayType.Undefined)
              )

              .Add(
              GetPropertyMetadata(Function() LayoutSource.ColumnNumber, LayoutColumnType.Well, LayoutColumnId.ScTp, Nothing, Nothing, IncludedInLayout.Mandatory, DisplayType.Undefined)
              )

            End With
          End If
          Return mPropertyMetadata
        End Get
      End Property

    End Class

  End Class

End Namespace
