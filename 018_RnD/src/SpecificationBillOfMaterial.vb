' Wraps a bill-of-material DTO so customization code can read and edit its header, items and grid
' layouts, keeping the wrappers and the DTO's own item list in step. The constructor builds the
' header, item and layout wrappers from the DTO; AddBomItem and RemoveBomItem change the DTO list
' and the wrapper list together, renumber items, record item numbers and report the list through
' ValueChanged. SyncChanges later gathers the change sets of this object, each item, each item
' attribute and the header into change DTOs and writes them into this object's own change set
' under fixed keys. CommitChanges saves the info field and refreshes the stored copy, while
' change-tracking state and the API instance are pushed down to every nested wrapper.
Imports System.Diagnostics.CodeAnalysis
Imports System.Globalization
Imports RnD.API
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Exceptions
Imports RnD.Model
Imports RnD.Model.BaseTypes
Imports RnD.Model.Belmebex
Imports RnD.Model.EF
Imports RnD.Utilities

<SuppressMessage("Microsoft.Maintainability", "CA1501")>
Public Class SpecificationBillOfMaterial
    Inherits CustomizationObjectWithChangeTracking(Of BillOfMaterialFullDTO, RndvSpIi)
    Implements ISpecificationBillOfMaterial, IHasNestedObjectsWithChangeTracking


#Region "Fields"
    Private mBomHeader As SpecificationBomHeader
    ''' <summary>
    ''' Item numbers assigned by AddBomItem, in call order; SyncChanges publishes this list under
    ''' the AddedBomItems key.
    ''' </summary>
    Private mAddedBomItems As List(Of Decimal) = Nothing
    ''' <summary>
    ''' Item numbers passed to RemoveBomItem, as given before renumbering; published under the
    ''' RemovedBomItems key.
    ''' </summary>
    Private mRemovedBomItems As List(Of Decimal) = Nothing
    ''' <summary>
    ''' Wrappers for InternalDTO.BomItems; AddBomItem and RemoveBomItem edit both lists so they hold
    ''' the same items.
    ''' </summary>
    Private mBomItems As List(Of ISpecificationBomItem) = Nothing
    Private mLayout As List(Of ILayout)
    Private mInfoField As IInfoField

    ''' <summary>
    ''' Change-set keys; the first three are BillOfMaterialFullDTO member names, the last two are
    ''' BomAction member names used for the per-cell change lists.
    ''' </summary>
    Private Shared ReadOnly mAddedBomItemsPropertyName As String = NameOf(BillOfMaterialFullDTO.AddedBomItems)
    Private Shared ReadOnly mRemovedBomItemsPropertyName As String = NameOf(BillOfMaterialFullDTO.RemovedBomItems)
    Private Shared ReadOnly mBomPropertyName As String = NameOf(BillOfMaterialFullDTO.BomItems)
    Private Shared ReadOnly mChangedBomItemCellsKey As String = NameOf(BomAction.ModifiedBomItems)
    Private Shared ReadOnly mChangedBomHeaderCellsKey As String = NameOf(BomAction.ModifiedBomHeader)
#End Region

#Region "Constructor"

    Public Sub New(aBomFullDto As BillOfMaterialFullDTO, aInfoField As IInfoField, aAPI As IAPI)
        MyBase.New(aBomFullDto, aAPI)

        ' The header wraps the same InternalDTO as this object, so header edits land in this
        ' bill's DTO.
        mBomHeader = New SpecificationBomHeader(InternalDTO, aInfoField, aAPI)
        mAddedBomItems = New List(Of Decimal)
        mRemovedBomItems = New List(Of Decimal)
        ' Item wrappers are created from the DTO's current item list; later additions must go
        ' through AddBomItem to stay in both lists.
        mBomItems = WrapperConverter.GetBomItems(InternalDTO.BomItems, aInfoField, aAPI).ToList()
        mLayout = WrapperConverter.GetLayouts(InternalDTO.GridLayout, aAPI).ToList()
        mInfoField = aInfoField
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property GridLayout As IReadOnlyCollection(Of ILayout) Implements ISpecificationBillOfMaterial.GridLayout
        Get
            Return mLayout.AsReadOnly()
        End Get
    End Property


    Public ReadOnly Property BomHeader As ISpecificationBomHeader Implements ISpecificationBillOfMaterial.BomHeader
        Get
            Return mBomHeader
        End Get
    End Property

    Public ReadOnly Property BomItems As IReadOnlyCollection(Of ISpecificationBomItem) Implements ISpecificationBillOfMaterial.BomItems
        Get
            Return mBomItems.AsReadOnly()
        End Get
    End Property
#End Region

#Region "Functions"
    ''' <summary>
    ''' Checks the item's type, gives it the next item number, copies the specification keys from
    ''' this bill, then adds it to the DTO list and the wrapper list and aligns its change tracking
    ''' with this object.
    ''' </summary>
    Public Sub AddBomItem(aBomItemToAdd As ISpecificationBomItem) Implements ISpecificationBillOfMaterial.AddBomItem
        If aBomItemToAdd Is Nothing Then
            Throw New ArgumentNullException(NameOf(aBomItemToAdd))
        End If

        ' The DirectCasts below to IHasInternalDTO, IHasParent and IHasChangeTracking depend on
        ' this check; a type missing any of them is rejected with a BusinessException instead of
        ' failing mid-way after partial changes.
        If Not IsAssignableBomItem(aBomItemToAdd) Then
            Throw New BusinessException(String.Format("Type '{0}' cannot be assigned as Bom Item to the Bom Item List.", aBomItemToAdd.[GetType]().ToString()))
        End If

        Dim newInternalDTOObject = DirectCast(aBomItemToAdd, IHasInternalDTO(Of BillOfMaterialItemFullDTO)).InternalDTO

        'get the largest itemnumber and add 10
        Dim itemNumber As Decimal = 0

        ' Numbering is largest plus 10, not count-based: items 10, 20, 30 give 40; items 10, 50
        ' give 60; an empty list gives 10.
        For Each item As BillOfMaterialItemFullDTO In InternalDTO.BomItems
            If item.ItemNumber > itemNumber Then itemNumber = item.ItemNumber
        Next
        newInternalDTOObject.ItemNumber = itemNumber + 10

        'set essential properties that are not set in the constructor of the creating customer code
        newInternalDTOObject.SP = InternalDTO.SP
        ' The item inherits specification, version, location, alternative and usage from the bill
        ' so it belongs to the same record as its siblings.
        newInternalDTOObject.SP_Version = InternalDTO.SP_Version
        newInternalDTOObject.Location = InternalDTO.Location

        newInternalDTOObject.Alternative = InternalDTO.Alternative
        newInternalDTOObject.BomUsage = InternalDTO.BomUsage

        newInternalDTOObject.ComponentLocation = InternalDTO.Location.Value
        newInternalDTOObject.InfoCardId = InternalDTO.InfoCard
        newInternalDTOObject.InfoCardNodeNumber = InternalDTO.InfoCardNodeNumber
        newInternalDTOObject.InfoFieldId = InternalDTO.InfoField
        newInternalDTOObject.InfoFieldNodeNumber = InternalDTO.InfoFieldNodeNumber

        ' Attributes are re-parented to this specification and version, whatever the creating code
        ' set.
        For Each attribute In newInternalDTOObject.Attributes
            attribute.ParentId = InternalDTO.SP
            attribute.ParentVersion = InternalDTO.SP_Version
        Next

        ' Add to internal Dto
        InternalDTO.BomItems.Add(newInternalDTOObject)

        ' set parent reference
        DirectCast(aBomItemToAdd, IHasParent(Of IInfoField)).Parent = mInfoField

        ' set changeTrackingEnabled equal to setting of parent object
        DirectCast(aBomItemToAdd, IHasChangeTracking).ChangeTrackingEnabled = ChangeTrackingEnabled

        ' set changeTrackingEnabled on all nested objects
        aBomItemToAdd.Attributes.Cast(Of IHasChangeTracking)().ToList().ForEach(Sub(x) x.ChangeTrackingEnabled = ChangeTrackingEnabled)

        ' Add to internal list
        mBomItems.Add(aBomItemToAdd)

        ' The number is read after assignment above, so the recorded value matches the DTO's
        ' ItemNumber at this moment.
        mAddedBomItems.Add(newInternalDTOObject.ItemNumber)
        ' Reports the whole DTO item list, not just the new item, under the BomItems key.
        ValueChanged(mBomPropertyName, InternalDTO.BomItems)

        NotifyPropertyChanged()
    End Sub

    ''' <summary>
    ''' Finds the wrapper by BomItemId, removes the matching DTO and wrapper, renumbers the
    ''' remaining DTOs and records the removed number. An unknown number throws a BusinessException
    ''' before anything is changed.
    ''' </summary>
    Public Sub RemoveBomItem(aItemNumber As Decimal) Implements ISpecificationBillOfMaterial.RemoveBomItem
        Dim specificationBomItem = BomItems.FirstOrDefault(Function(x) x.BomItemId.Equals(aItemNumber))
        If specificationBomItem Is Nothing Then
            Throw New BusinessException(String.Format("Bom Item with Identifier {0} is not part of the List!", aItemNumber))
        End If

        ' Reset parent reference
        DirectCast(specificationBomItem, IHasParent(Of IInfoField)).Parent = Nothing

        ' set changeTrackingEnabled to disable change tracking
        DirectCast(specificationBomItem, IHasChangeTracking).ChangeTrackingEnabled = False

        'BomItemId = ItemNumber
        Dim itemToRemove = InternalDTO.BomItems.First(Function(x) x.ItemNumber.Equals(aItemNumber))

        'remove GLobalTempIndex-Item
        InternalDTO.BomItems = InternalDTO.BomItems.Where(Function(x) x.ItemNumber <> itemToRemove.ItemNumber).ToList()
        ' Filtering happens before renumbering, so both filters compare against the old number.
        mBomItems = mBomItems.Where(Function(x) x.BomItemId.Value <> itemToRemove.ItemNumber).ToList()

        'set new itemNumbers
        For Each item As BillOfMaterialItemFullDTO In InternalDTO.BomItems
            ' Renumbers by list position in steps of 10: removing 20 from 10, 20, 30, 40 leaves
            ' 10, 30, 40, which become 10, 20, 30. Gaps left by earlier removals or by AddBomItem
            ' numbering are closed as well.
            item.ItemNumber = Convert.ToDecimal((InternalDTO.BomItems.IndexOf(item) + 1) * 10, CultureInfo.InvariantCulture)
        Next

        ' The number recorded is the one passed in, which may now belong to a different,
        ' renumbered item.
        mRemovedBomItems.Add(aItemNumber)

        ValueChanged(mBomPropertyName, InternalDTO.BomItems)

        NotifyPropertyChanged()
    End Sub

    ''' <summary>
    ''' The test uses the runtime type, so the declared ISpecificationBomItem interface alone is not
    ''' enough.
    ''' </summary>
    Private Function IsAssignableBomItem(aBomItem As ISpecificationBomItem) As Boolean
        Dim bomItemType = DirectCast(aBomItem, Object).[GetType]()

        Return GetType(IHasInternalDTO(Of BillOfMaterialItemFullDTO)).IsAssignableFrom(bomItemType) AndAlso
               GetType(IHasChangeTracking).IsAssignableFrom(bomItemType) AndAlso
               GetType(IHasParent(Of IInfoField)).IsAssignableFrom(bomItemType)
    End Function

    ''' <summary>
    ''' True when this object's own change set has entries, or when any item or any item attribute
    ''' has tracked changes. A null change set counts as no change.
    ''' </summary>
    Private Function HasBomItemListChanges() As Boolean
        ' check BomItemList changes

        If DirectCast(Me, IHasChangeTracking).ChangeSet?.Any() Then Return True

        ' Returns at the first change found; the full collection is done in SyncChanges.
        For Each bomItem As ISpecificationBomItem In mBomItems
            If DirectCast(bomItem, IHasChangeTracking).ChangeSet?.Any() Then Return True

            'check Attribute Changers:
            For Each attribute In bomItem.Attributes
                If DirectCast(attribute, IHasChangeTracking).ChangeSet?.Any() Then Return True
            Next
        Next

        Return False
    End Function

    ''' <summary>
    ''' Also true whenever this object's own change set has entries, not only when the header itself
    ''' changed.
    ''' </summary>
    Private Function HasBomHeaderChanges() As Boolean
        ' check bomHeader changes
        If DirectCast(Me, IHasChangeTracking).ChangeSet?.Any() Then Return True

        ' check bomHeader changes
        If DirectCast(mBomHeader, IHasChangeTracking).ChangeSet?.Any() Then Return True

        Return False
    End Function

    ''' <summary>
    ''' Runs two phases in order, items then header, each adding entries to this object's own change
    ''' set.
    ''' </summary>
    Public Overloads Sub SyncChanges() Implements IHasNestedObjectsWithChangeTracking.SyncChanges
        If HasBomItemListChanges() Then

            Dim changedBomItemCellList = New List(Of BomItemChangeDTO)()

            For Each bomItem As ISpecificationBomItem In mBomItems
                ' iterate over bomItems and save their changes
                'Add ItemChanges
                Dim changeSet = DirectCast(bomItem, IHasChangeTracking).ChangeSet
                ' One BomItemChangeDTO per changed property, keyed by the item's BomItemId and the
                ' property name.
                If changeSet?.Any() Then
                    For Each changedProperty In changeSet
                        Dim bomItemChange = New BomItemChangeDTO() With {
                            .Identifier = bomItem.BomItemId,
                            .Property = changedProperty.Key
                        }

                        ' The five quantity-like item properties get a decimal value and a
                        ' formatted string; every other property keeps only its string form.
                        If changedProperty.Key = Utils.GetPropertyName(Of BillOfMaterialItemFullDTO, Decimal?)(Function(x) x.ConversionQuantity) OrElse
                           changedProperty.Key = Utils.GetPropertyName(Of BillOfMaterialItemFullDTO, Decimal?)(Function(x) x.ConversionFactor) OrElse
                           changedProperty.Key = Utils.GetPropertyName(Of BillOfMaterialItemFullDTO, Decimal?)(Function(x) x.MinimumQuantity) OrElse
                           changedProperty.Key = Utils.GetPropertyName(Of BillOfMaterialItemFullDTO, Decimal?)(Function(x) x.MaximumQuantity) OrElse
                           changedProperty.Key = Utils.GetPropertyName(Of BillOfMaterialItemFullDTO, Decimal?)(Function(x) x.Quantity) Then

                            ' A cleared value is still reported, with both decimal and string left
                            ' Nothing, so the receiver can tell the cell was emptied.
                            If changedProperty.Value Is Nothing Then
                                bomItemChange.DecimalValue = Nothing
                                bomItemChange.StringValue = Nothing
                                changedBomItemCellList.Add(bomItemChange)

                                Continue For
                            End If

                            ' Conversion uses the invariant culture, so a string value "1.5"
                            ' becomes 1.5 whatever the current culture; a value that cannot
                            ' convert throws here.
                            bomItemChange.DecimalValue = Convert.ToDecimal(changedProperty.Value, CultureInfo.InvariantCulture)
                            Dim decimalString = bomItemChange.DecimalValue.Value.ToString(CultureInfo.InvariantCulture)
                            ' The display string comes from the API formatter using the info
                            ' field's format, with the invariant decimal text as input.
                            bomItemChange.StringValue = API.ValueFormatter.FormatResult(bomItemChange.DecimalValue, decimalString, mInfoField.Format).StringValue
                        Else
                            If changedProperty.Value Is Nothing Then
                                bomItemChange.StringValue = Nothing
                                changedBomItemCellList.Add(bomItemChange)

                                Continue For
                            End If

                            bomItemChange.StringValue = changedProperty.Value.ToString()
                        End If

                        changedBomItemCellList.Add(bomItemChange)

                    Next
                End If

                'Add Attribute Changes:
                For Each attribute In bomItem.Attributes
                    ' Attributes produce one entry each, carrying the attribute's current Value
                    ' rather than one entry per changed property.
                    Dim attributeChangeSet = DirectCast(attribute, IHasChangeTracking).ChangeSet
                    If attributeChangeSet?.Any() Then
                        changedBomItemCellList.Add(New BomItemChangeDTO() With {
                                                       .Identifier = bomItem.BomItemId,
                                                       .AttributeID = attribute.ID,
                                                       .StringValue = attribute.Value
                                                   })
                    End If
                Next

            Next

            ' These writes make this object's own change set non-empty, so HasBomHeaderChanges
            ' below returns true and the header phase runs as well.
            DirectCast(Me, IHasChangeTracking).ChangeSet(mBomPropertyName) = InternalDTO.BomItems
            DirectCast(Me, IHasChangeTracking).ChangeSet(mAddedBomItemsPropertyName) = mAddedBomItems
            DirectCast(Me, IHasChangeTracking).ChangeSet(mRemovedBomItemsPropertyName) = mRemovedBomItems
            ' The cell-change key is added only when at least one item or attribute entry was
            ' built.
            If changedBomItemCellList.Any() Then
                DirectCast(Me, IHasChangeTracking).ChangeSet(mChangedBomItemCellsKey) = changedBomItemCellList
            End If
        End If

        ' Builds header cell changes the same way as the item cells, but without an item
        ' identifier.
        If HasBomHeaderChanges() Then
            Dim changedBomHeaderCellList = New List(Of BomHeaderChangeDTO)()
            Dim changeSet = DirectCast(mBomHeader, IHasChangeTracking).ChangeSet
            If changeSet?.Any() Then

                For Each changedProperty In changeSet
                    Dim bomItemChange = New BomHeaderChangeDTO() With {
                        .[Property] = changedProperty.Key
                    }

                    ' The header uses its own property names, MinQuantity, MaxQuantity and
                    ' BaseQuantity, unlike the item's MinimumQuantity, MaximumQuantity and
                    ' Quantity.
                    If changedProperty.Key = Utils.GetPropertyName(Function(x As BillOfMaterialFullDTO) x.ConversionQuantity) OrElse
                       changedProperty.Key = Utils.GetPropertyName(Function(x As BillOfMaterialFullDTO) x.ConversionFactor) OrElse
                       changedProperty.Key = Utils.GetPropertyName(Function(x As BillOfMaterialFullDTO) x.MinQuantity) OrElse
                       changedProperty.Key = Utils.GetPropertyName(Function(x As BillOfMaterialFullDTO) x.MaxQuantity) OrElse
                       changedProperty.Key = Utils.GetPropertyName(Function(x As BillOfMaterialFullDTO) x.BaseQuantity) Then

                        If changedProperty.Value Is Nothing Then
                            bomItemChange.DecimalValue = Nothing
                            bomItemChange.StringValue = Nothing
                            changedBomHeaderCellList.Add(bomItemChange)

                            Continue For
                        End If

                        bomItemChange.DecimalValue = Convert.ToDecimal(changedProperty.Value, CultureInfo.InvariantCulture)
                        Dim decimalString = bomItemChange.DecimalValue.Value.ToString(CultureInfo.InvariantCulture)
                        bomItemChange.StringValue = API.ValueFormatter.FormatResult(bomItemChange.DecimalValue, decimalString, mInfoField.Format).StringValue
                    Else
                        If changedProperty.Value Is Nothing Then
                            bomItemChange.StringValue = Nothing
                            changedBomHeaderCellList.Add(bomItemChange)

                            Continue For
                        End If

                        bomItemChange.StringValue = changedProperty.Value.ToString()
                    End If

                    changedBomHeaderCellList.Add(bomItemChange)

                Next
            End If
            ' Writes the whole DTO under the BomItems key, so when both phases run this value
            ' replaces the item list stored in the first phase.
            DirectCast(Me, IHasChangeTracking).ChangeSet(mBomPropertyName) = InternalDTO
            If changedBomHeaderCellList.Any() Then
                DirectCast(Me, IHasChangeTracking).ChangeSet(mChangedBomHeaderCellsKey) = changedBomHeaderCellList
            End If
        End If
    End Sub

    ''' <summary>
    ''' Pushes the new state to every item wrapper, each of its attributes and the header, so nested
    ''' edits are tracked or ignored together with this object.
    ''' </summary>
    Friend Overrides Sub ChangeTrackingStateChanged(aEnabled As Boolean)
        ' set ChangeTRackingState of all child objects
        For Each specificationBomItem In mBomItems
            DirectCast(specificationBomItem, IHasChangeTracking).ChangeTrackingEnabled = aEnabled
            For Each attribute In specificationBomItem.Attributes
                DirectCast(attribute, IHasChangeTracking).ChangeTrackingEnabled = aEnabled
            Next
        Next
        DirectCast(mBomHeader, IHasChangeTracking).ChangeTrackingEnabled = aEnabled
    End Sub

    ''' <summary>
    ''' The info field is saved first and the stored copy is updated afterwards from the current
    ''' DTO, so the copy reflects what was sent to the save.
    ''' </summary>
    Friend Overrides Sub CommitChanges()
        InstanceAPI.SaveInfoField(mInfoField)
        UpdateCopy(InternalDTO)
    End Sub

    ''' <summary>
    ''' Hands the new API instance to items, layouts and the header; the item and layout lists are
    ''' skipped while they are Nothing, the header is not.
    ''' </summary>
    Protected Overrides Sub PropagateAPI(aApi As IAPI)
        If mBomItems IsNot Nothing Then
            For Each specificationBomItem In mBomItems
                specificationBomItem.SetAPIInstance(aApi)
            Next
        End If

        If mLayout IsNot Nothing Then
            For Each layout In mLayout
                layout.SetAPIInstance(aApi)
            Next
        End If
        DirectCast(mBomHeader, ICustomizationObject).SetAPIInstance(aApi)
    End Sub
#End Region

End Class
