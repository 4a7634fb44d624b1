' Configures an editable layout over ComponentHeaderDTO rows for a specification's component list,
' with no default sort. Its fixed columns come from nine properties of LayoutSource passed to
' GetPropertyMetadata, and they are cached on first read. Through IHasAttributesInLayout it also
' supplies one attribute column per active attribute header; these are rebuilt on every call and
' run through SequenceCalculator before being returned.
Imports PostSharp.Aspects
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Layout
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Namespace Layout
  ''' <inheritdoc />
  Public Class SpecificationComponentListLayoutConfiguration
    Inherits GenericLayoutConfiguration(Of ComponentHeaderDTO)
    Implements IHasAttributesInLayout

#Region " Constructors "

    ''' <summary>
    ''' Creates a new instance of the layout provider for the specification component list.
    ''' </summary>
    ''' <param name="aSession"></param>
    Public Sub New(ByVal aSession As ISession(Of Global.RnD.Model.EF.RnDConnection))
      MyBase.New(aSession)
    End Sub

#End Region

#Region " Properties "

    ''' <inheritdoc />
    Public Overrides ReadOnly Property LayoutType As LayoutType = LayoutType.SpecificationComponentList

    ''' <inheritdoc />
    Public Overrides ReadOnly Property Editable As Boolean = True

    ''' <inheritdoc />
    Public Overrides ReadOnly Property HasDefaultSort As Boolean = False

    ''' <inheritdoc />
    Public ReadOnly Property AttributeTypes As LayoutAttributes() Implements IHasAttributesInLayout.AttributeTypes
      Get
        ' In Visual Basic the bound is the upper index, so this returns a new one-element array
        ' whose single element holds the default value of LayoutAttributes.
        Return New LayoutAttributes(0) {}
      End Get
    End Property

    ''' <inheritdoc />
    Public Function GetAttributesMetadata() As IQueryable(Of PropertyMetadataDTO) Implements IHasAttributesInLayout.GetAttributesMetadata
      Dim lHeaders As New List(Of AttributeDTO)(Attributes.GetActiveHeaders)
      ' Each header becomes a non-mandatory attribute column. Its short description is the display
      ' name and its ID goes into ColumnTypeSelector, so two headers with the same short
      ' description still give distinct columns.
      Dim lList = lHeaders.Select(Function(activeAttr) _
                                     New PropertyMetadataDTO() With {.Name = activeAttr.ShortDescription,
                                                                     .Type = NameOf(Attribute),
                                                                     .Mandatory = False,
                                                                     .ColumnId = LayoutColumnId.AnyTp.GetDescription,
                                                                     .ColumnType = LayoutColumnType.Attribute.GetDescription,
                                                                     .ColumnTypeSelector = activeAttr.ID}).ToList

      ' ToList has already materialised the items, so any change this call makes to them stays on
      ' the objects handed back. A deferred Select would create new objects on each enumeration
      ' and lose those changes.
      SequenceCalculator.VerifyAndUpdateSequences(lList.AsEnumerable, True)

      ' The query runs over the in-memory list; with no active headers it is empty.
      Return lList.AsQueryable
    End Function


#End Region

    Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)

      Get
        If mPropertyMetadata Is Nothing Then
          ' ShowPercent, RelativeChildQuantities and Declared are shown as FixedText, while the
          ' other six use GetPropertyMetadata's default display type.
          mPropertyMetadata = New List(Of PropertyMetadataDTO) From {
             GetPropertyMetadata(Function() LayoutSource.ObjectVersion),
             GetPropertyMetadata(Function() LayoutSource.ShortDescription),
             GetPropertyMetadata(Function() LayoutSource.Description),
             GetPropertyMetadata(Function() LayoutSource.Quantity),
             GetPropertyMetadata(Function() LayoutSource.ShowPercent, displayType:=DisplayType.FixedText),
             GetPropertyMetadata(Function() LayoutSource.RelativeChildQuantities, displayType:=DisplayType.FixedText),
             GetPropertyMetadata(Function() LayoutSource.GroupName),
             GetPropertyMetadata(Function() LayoutSource.FunctionName),
             GetPropertyMetadata(Function() LayoutSource.Declared, displayType:=DisplayType.FixedText)
             }
        End If
        Return mPropertyMetadata

      End Get
    End Property

  End Class
End Namespace
