' Supplies the candidate columns for the editable worksheet-details layout: attributes, info
' fields, method standard properties, sample standard properties and method cells. Each Get method
' builds a list in memory and stamps column ids and types on it. It then passes the list to
' SequenceCalculator.VerifyAndUpdateSequences and returns it as an IQueryable. Method and sample
' properties come from MethodListLayoutConfiguration and SampleListLayoutConfiguration built on
' this same session, then retagged for this layout. Method cells are read directly from the
' session's context.
#Region "Imports"

Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports System.Data.Entity

#End Region


Namespace Layout

  Public Class WorkSheetDetailsLayoutConfiguration
    Inherits GenericLayoutConfiguration(Of WorksheetHeaderDTO)
    Implements BusinessLayer.Interfaces.Layout.IHasAttributesInLayout,
               BusinessLayer.Interfaces.Layout.IHasMethodPropertiesInLayout,
               BusinessLayer.Interfaces.Layout.IHasSamplePropertiesInLayout,
               BusinessLayer.Interfaces.Layout.IHasMethodCellsInLayout,
               BusinessLayer.Interfaces.Layout.IHasInfoFieldsInLayout


#Region "Constructors"

    ''' <summary>
    ''' The base class keeps the session. GetMethodProperties, GetSampleProperties and
    ''' GetMethodCellsMetadata read it back through Session to build their data.
    ''' </summary>
    Public Sub New(ByVal aSession As ISession(Of RnDConnection))
      MyBase.New(aSession)
    End Sub

#End Region

#Region "Properties inherited from GenericLayoutConfiguration"

    Public Overrides ReadOnly Property LayoutType As LayoutType
      Get
        Return RnD.Common.Enums.LayoutType.WorkSheetDetails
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

#End Region

#Region "Properties and methods required by IHasAttributesInLayout interface"

    ''' <summary>
    ''' Declares LayoutAttributes.Any and LayoutAttributes.Sample as the attribute kinds this layout
    ''' accepts.
    ''' </summary>
    ReadOnly Property AttributeTypes() As RnD.Common.Enums.LayoutAttributes() Implements BusinessLayer.Interfaces.Layout.IHasAttributesInLayout.AttributeTypes
      Get
        Return {LayoutAttributes.Any, LayoutAttributes.Sample}
      End Get
    End Property
    Public Function GetAttributesMetadata() As IQueryable(Of PropertyMetadataDTO) Implements BusinessLayer.Interfaces.Layout.IHasAttributesInLayout.GetAttributesMetadata

      ' ToList materializes the active headers first, so the projection using GetDescription and
      ' ToString runs in memory. Every attribute shares the AnyTp column id and is told apart only
      ' by its ID in ColumnTypeSelector.
      Dim allProperties = (From activeAttr In Attributes.GetActiveHeaders().ToList()
                           Select New PropertyMetadataDTO() With
                                    {
                                      .Name = activeAttr.ShortDescription,
                                      .Type = "Attribute",
                                      .Mandatory = False,
                                      .ColumnId = LayoutColumnId.AnyTp.GetDescription(),
                                      .ColumnType = LayoutColumnType.Attribute.GetDescription(),
                                      .ColumnTypeSelector = activeAttr.ID.ToString
                                    }).ToList()

      ' Runs on the finished list, so it sees every projected attribute before the result is
      ' returned.
      SequenceCalculator.VerifyAndUpdateSequences(allProperties, True)

      ' AsQueryable wraps the in-memory list, so any further query by the caller runs in memory
      ' and not against the database.
      Return allProperties.AsQueryable()

    End Function

#End Region

#Region "Properties and methods required by IHasInfoFieldsInLayout interface"

    Public Function GetInfoFieldsMetadata() As IQueryable(Of InfoFieldMetadataDTO) Implements BusinessLayer.Interfaces.Layout.IHasInfoFieldsInLayout.GetInfoFieldsMetadata
      Dim allInfoFields = (From infoField In InfoFields.GetHeadersForLayout()).ToList()

      ' The flags come from null checks. For example, an info field with a PostAction and no
      ' ValidationCF gives HasPostAction True and HasValidation False.
      Dim allProperties = (From infoField In allInfoFields
                           Select New InfoFieldMetadataDTO() With
                                    {
                                      .Name = infoField.ShortDescription,
                                      .Type = "InfoField",
                                      .ColumnId = LayoutColumnId.AnyTp.GetDescription(),
                                      .ColumnType = LayoutColumnType.InfoField.GetDescription(),
                                      .ColumnTypeSelector = infoField.ID.ToString,
                                      .Mandatory = False,
                                      .DisplayType = infoField.DisplayType,
                                      .HasPostAction = infoField.PostAction IsNot Nothing,
                                      .HasValidation = infoField.ValidationCF IsNot Nothing
                                    }).ToList()

      SequenceCalculator.VerifyAndUpdateSequences(allProperties, True)

      Return allProperties.AsQueryable()
    End Function

#End Region


#Region "Properties and methods required by IHasMethodPropertiesInLayout interface"

    Public Function GetMethodProperties() As IQueryable(Of PropertyMetadataDTO) Implements BusinessLayer.Interfaces.Layout.IHasMethodPropertiesInLayout.GetMethodProperties

      ' ToList gives a mutable copy, so entries can be retagged and removed below.
      Dim methodProperties = New MethodListLayoutConfiguration(MyBase.Session).GetStandardProperties().ToList

      Dim shortDescriptionProperty As PropertyMetadataDTO = Nothing
      Dim longDescriptionProperty As PropertyMetadataDTO = Nothing

      For Each tempProperty In methodProperties

        tempProperty.ColumnId = LayoutColumnId.MeTp.GetDescription()
        tempProperty.ColumnType = LayoutColumnType.StandardProperty.GetDescription()
        ' Method properties use the fixed selector "~ANY~" together with the MeTp column id.
        tempProperty.ColumnIdSelector = "~ANY~"

        ' The two equipment description entries are only captured here and are removed after the
        ' loop. Removing them inside the For Each would change the list during enumeration and
        ' throw InvalidOperationException. If either name is absent, its variable stays Nothing.
        If (tempProperty.Name.Equals("EquipmentShortDescription")) Then shortDescriptionProperty = tempProperty
        If (tempProperty.Name.Equals("EquipmentDescription")) Then longDescriptionProperty = tempProperty

      Next

      ' When no entry is Nothing, List.Remove(Nothing) finds nothing and returns False without
      ' throwing, so a missing equipment property is harmless.
      methodProperties.Remove(shortDescriptionProperty)
      methodProperties.Remove(longDescriptionProperty)

      ' Runs after the removals, so it sees only the remaining method properties.
      SequenceCalculator.VerifyAndUpdateSequences(methodProperties, True)

      Return methodProperties.AsQueryable()

    End Function

#End Region

#Region "Properties and methods required by IHasSamplePropertiesInLayout interface"

    Public Function GetSampleProperties() As IQueryable(Of PropertyMetadataDTO) Implements BusinessLayer.Interfaces.Layout.IHasSamplePropertiesInLayout.GetSampleProperties

      Dim sampleList As List(Of PropertyMetadataDTO) = New SampleListLayoutConfiguration(MyBase.Session).GetStandardProperties().ToList()

      ' Only ColumnId and ColumnType are overwritten; ColumnIdSelector keeps whatever the sample
      ' list configuration set.
      For Each tempProperty In sampleList
        tempProperty.ColumnId = LayoutColumnId.AnyTp.GetDescription()
        tempProperty.ColumnType = LayoutColumnType.Sample.GetDescription()
      Next

      SequenceCalculator.VerifyAndUpdateSequences(sampleList, True)

      Return sampleList.AsQueryable()

    End Function

#End Region

#Region "Required by IHasMethodCellsInLayout interface"

    Public Function GetMethodCellsMetadata() As IQueryable(Of PropertyMetadataDTO) Implements BusinessLayer.Interfaces.Layout.IHasMethodCellsInLayout.GetMethodCellsMetadata

      ' Distinct and ToList run in the database over pairs of short description and cell type. The
      ' DTO projection then runs in memory, where GetDisplayType is called for each pair. A
      ' description stored with two different types yields two entries with the same Name, e.g.
      ' "pH : ValueS" twice. The results are ordered by Name.
      Dim res = (From cell In Session.Context.RndvMtCell _
                Select cell.CELL_SHORT_DESC, cell.CELL_TP).Distinct().ToList().
                             Select(Function(cell) New PropertyMetadataDTO() With
                                                  {
                                                    .Mandatory = False,
                                                    .Type = "MethodCell",
                                                    .Name = cell.CELL_SHORT_DESC & " : ValueS",
                                                    .ColumnId = LayoutColumnId.AnyTp.GetDescription(),
                                                    .ColumnIdSelector = cell.CELL_SHORT_DESC,
                                                    .ColumnType = LayoutColumnType.Cell.GetDescription(),
                                                    .ColumnTypeSelector = "ValueS",
                                                    .DisplayType = GetDisplayType(cell.CELL_TP)
                                                  }).OrderBy(Function(x) x.Name).ToList()

      SequenceCalculator.VerifyAndUpdateSequences(res, True)

      Return res.AsQueryable()
    End Function

#End Region

#Region "Properties and methods required by IHasPropertyMetadata interface"
    ''' <summary>
    ''' Property metadata. The purpose is to have a property metadata with properties like: displayType
    ''' </summary>
    Protected Overrides ReadOnly Property PropertyMetadata() As List(Of PropertyMetadataDTO)
      Get
        ' Created lazily and kept in mPropertyMetadata, so every call returns the same list and
        ' items added to it persist.
        If mPropertyMetadata Is Nothing Then
          mPropertyMetadata = New List(Of PropertyMetadataDTO)()
        End If
        Return mPropertyMetadata
      End Get
    End Property

#End Region

  End Class

End Namespace
