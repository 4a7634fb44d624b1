' Wraps a component list DTO as a change-tracked model whose components form a tree stored flat.
' Each DTO has an Identifier and an optional ParentIdentifier, and each subtree sits contiguously
' right after its parent. The DTO list in InternalDTO.Components and the wrapper list mComponents
' are changed together and kept in the same order. Every add or remove sets Sequence, records the
' DTO list through ValueChanged and raises NotifyPropertyChanged. SyncChanges folds the change
' sets of the components and their attributes into this object's own change set.
Imports RnD.Model
Imports RnD.API
Imports RnD.Common
Imports RnD.Model.BaseTypes
Imports RnD.BusinessLayer.Interfaces.Enums
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Model.EF
Imports RnD.Utilities
Imports RnD.Common.Exceptions
Imports RnD.Common.Enums

Namespace Model.Belmebex

Public Class SpecificationComponentList
    Inherits CustomizationObjectWithChangeTracking(Of ComponentListFullDTO, RndvSpIi)
    Implements ISpecificationComponentList
    Implements IHasNestedObjectsWithChangeTracking

    ''' <summary>
    ''' Change-set key for the full DTO list, taken from the Components property of
    ''' ComponentListFullDTO through a lambda instead of a literal.
    ''' </summary>
    Private Shared ReadOnly mComponentsPropertyName As String = Utils.GetPropertyName(Of ComponentListFullDTO, List(Of ComponentFullDTO))(Function(x) x.Components)
    ''' <summary>
    ''' Change-set key for the ComponentChangeDTO list built in SyncChanges; NameOf yields the
    ''' member name ModifiedComponents.
    ''' </summary>
    Private Shared ReadOnly mChangedCellsKey As String = NameOf(ComponentListAction.ModifiedComponents)
    ''' <summary>
    ''' Stays Nothing until LayoutDetails is first read, which PropagateAPI checks before use.
    ''' </summary>
    Private mLayoutDetails As IReadOnlyList(Of ILayout)
    Private mComponents As List(Of ISpecificationComponent) = Nothing
    Private mInfoField As IInfoField

    ''' <summary>
    ''' The info field passed here becomes the Parent of every component added later and is saved by
    ''' CommitChanges.
    ''' </summary>
    Friend Sub New(ByVal aComponentList As ComponentListFullDTO, ByVal aInfoField As IInfoField, ByVal aApi As IAPI)
        MyBase.New(aComponentList, aApi)
        mComponents = WrapperConverter.GetSpecificationComponents(Me.InternalDTO.Components, aInfoField, aApi).ToList
        mInfoField = aInfoField
    End Sub

    ''' <summary>
    ''' Without an info field, mInfoField stays Nothing, so added components get a Nothing parent
    ''' and CommitChanges only refreshes the stored copy.
    ''' </summary>
    Public Sub New(ByVal aComponentList As ComponentListFullDTO, ByVal aApi As IAPI)
        MyBase.new(aComponentList, aApi)
        mComponents = WrapperConverter.GetSpecificationComponents(Me.InternalDTO.Components, Nothing, aApi).ToList
    End Sub

    Public ReadOnly Property LayoutType As LayoutType Implements ISpecificationComponentList.LayoutType
        Get
            Return Me.InternalDTO.LayoutType
        End Get
    End Property

    Public ReadOnly Property Layout As Decimal Implements ISpecificationComponentList.Layout
        Get
            Return Me.InternalDTO.Layout
        End Get
    End Property

    Public ReadOnly Property LayoutVersion As Decimal Implements ISpecificationComponentList.LayoutVersion
        Get
            Return Me.InternalDTO.LayoutVersion
        End Get
    End Property

    Public ReadOnly Property LayoutDetails As IReadOnlyList(Of ILayout) Implements ISpecificationComponentList.LayoutDetails
        Get
            ' Converted from the DTO once and cached, so later changes to the DTO's layout details
            ' are not reflected.
            If mLayoutDetails Is Nothing Then
                mLayoutDetails = WrapperConverter.GetLayouts(InternalDTO.LayoutDetails.ToList(), API)
            End If
            Return mLayoutDetails
        End Get
    End Property

    Public ReadOnly Property Format As String Implements ISpecificationComponentList.Format
        Get
            Return Me.InternalDTO.Format
        End Get
    End Property

    Public ReadOnly Property Components As IReadOnlyList(Of ISpecificationComponent) Implements ISpecificationComponentList.Components
        Get
            ' A read-only view over the current wrapper list; RemoveComponent replaces
            ' mComponents, so a view taken before a removal keeps showing the old components.
            Return mComponents.AsReadOnly()
        End Get
    End Property

    ''' <summary>
    ''' Appends a root component after all existing subtrees. It rejects Nothing, a duplicate
    ''' Identifier, an ID already at top level, and types lacking the interfaces the casts below
    ''' need.
    ''' </summary>
    Public Sub AddTopLevelComponent(ByVal aComponentToAdd As ISpecificationComponent) Implements ISpecificationComponentList.AddTopLevelComponent
        If aComponentToAdd Is Nothing Then
            Throw New ArgumentNullException(NameOf(aComponentToAdd))
        End If

        If InternalDTO.Components.Any(Function(x) x.Identifier.Equals(aComponentToAdd.Identifier)) Then
            Throw New BusinessException("Component with same Identifier already added!")
        End If

        If InternalDTO.Components.Any(Function(x) x.ParentIdentifier Is Nothing AndAlso x.ID.Equals(aComponentToAdd.Id)) Then
            Throw New BusinessException("Component already added as top level!")
        End If

        If Not IsAssignableComponent(aComponentToAdd) Then
            Throw New BusinessException($"Type '{aComponentToAdd.GetType().ToString()}' cannot be assigned as Component to the Component List.")
        End If

        Dim componentDTO As ComponentFullDTO = DirectCast(aComponentToAdd, IHasInternalDTO(Of ComponentFullDTO)).InternalDTO

        ' Count is taken before the add, so Sequence equals the new index: with three components
        ' it becomes 3, and no renumbering is needed.
        componentDTO.Sequence = InternalDTO.Components.Count
        componentDTO.Format = Me.InternalDTO.Format

        InternalDTO.Components.Add(componentDTO)
        ' The new component and its attributes take this list's info field and tracking state, so
        ' their later edits reach the change sets read by SyncChanges.
        DirectCast(aComponentToAdd, IHasParent(Of IInfoField)).Parent = mInfoField
        DirectCast(aComponentToAdd, IHasChangeTracking).ChangeTrackingEnabled = ChangeTrackingEnabled
        aComponentToAdd.Attributes.Cast(Of IHasChangeTracking).ToList().ForEach(Sub(x)
                                                                                   x.ChangeTrackingEnabled = ChangeTrackingEnabled
                                                                               End Sub)
        mComponents.Add(aComponentToAdd)

        ValueChanged(mComponentsPropertyName, InternalDTO.Components)
        NotifyPropertyChanged()
    End Sub

    ''' <summary>
    ''' Inserts the component directly after the parent's whole existing subtree, keeping subtrees
    ''' contiguous.
    ''' </summary>
    Public Sub AddSubComponent(ByVal aParentComponentIdentifier As Decimal, ByVal aComponentToAdd As ISpecificationComponent) Implements ISpecificationComponentList.AddSubComponent
        If aComponentToAdd Is Nothing Then
            Throw New ArgumentNullException(NameOf(aComponentToAdd))
        End If
        If Not Me.Components.Any(Function(x) x.Identifier = aParentComponentIdentifier) Then
            Throw New BusinessException($"Parent Component with Identifier {aParentComponentIdentifier} is not part of the List!")
        End If

        If InternalDTO.Components.Any(Function(x) x.Identifier.Equals(aComponentToAdd.Identifier)) Then
            Throw New BusinessException("Component with same Identifier already added!")
        End If

        ' The same ID may appear under different parents, but only once under a given parent.
        If InternalDTO.Components.Any(Function(x) x.ID.Equals(aComponentToAdd.Id) AndAlso x.ParentIdentifier.Equals(aParentComponentIdentifier)) Then
            Throw New BusinessException("Component already added to the parent Component")
        End If

        If Not IsAssignableComponent(aComponentToAdd) Then
            Throw New BusinessException($"Type '{aComponentToAdd.GetType().ToString()}' cannot be assigned as Component to the Component List.")
        End If

        Dim parentCI = InternalDTO.Components.First(Function(x) x.Identifier = aParentComponentIdentifier)
        Dim componentDTO As ComponentFullDTO = DirectCast(aComponentToAdd, IHasInternalDTO(Of ComponentFullDTO)).InternalDTO
        componentDTO.ParentIdentifier = aParentComponentIdentifier
        componentDTO.Format = Me.InternalDTO.Format
        ' Example: for [A(1), B(2, parent 1), C(3, parent 2), D(4, parent 1)] and parent 1, the
        ' last descendant is D at index 3, so the child goes to index 4; for parent 2 it is C at
        ' index 2, and the child lands at 3, before D.
        Dim lastParentChild = GetLastChildOf(parentCI, InternalDTO.Components)
        Dim lastParentChildIndex = InternalDTO.Components.IndexOf(lastParentChild)
        InternalDTO.Components.Insert(lastParentChildIndex + 1, componentDTO)
        DirectCast(aComponentToAdd, IHasParent(Of IInfoField)).Parent = mInfoField
        DirectCast(aComponentToAdd, IHasChangeTracking).ChangeTrackingEnabled = ChangeTrackingEnabled
        aComponentToAdd.Attributes.Cast(Of IHasChangeTracking).ToList().ForEach(Sub(x)
                                                                                   x.ChangeTrackingEnabled = ChangeTrackingEnabled
                                                                               End Sub)
        ' Uses the same index as the DTO insert, which relies on both lists sharing one order.
        mComponents.Insert(lastParentChildIndex + 1, aComponentToAdd)

        ' An insert in the middle shifts later entries, so every Sequence is reset to its list
        ' index.
        For Each comp In InternalDTO.Components
            comp.Sequence = Convert.ToDecimal(InternalDTO.Components.IndexOf(comp), System.Globalization.CultureInfo.InvariantCulture)
        Next

        ValueChanged(mComponentsPropertyName, InternalDTO.Components)
        NotifyPropertyChanged()
    End Sub

    ''' <summary>
    ''' Removes the component with all of its descendants. Only the removed root is detached and has
    ''' tracking switched off; the descendants are just dropped from both lists.
    ''' </summary>
    Public Sub RemoveComponent(ByVal aIdentifier As Decimal) Implements ISpecificationComponentList.RemoveComponent
        Dim componentToRemove As ISpecificationComponent = Me.Components.FirstOrDefault(Function(x) x.Identifier.Equals(aIdentifier))
        If componentToRemove Is Nothing Then
            Throw New BusinessException($"Component with Identifier {aIdentifier} is not part of the List!")
        End If
        DirectCast(componentToRemove, IHasParent(Of IInfoField)).Parent = Nothing
        DirectCast(componentToRemove, IHasChangeTracking).ChangeTrackingEnabled = False
        Dim startComp = InternalDTO.Components.First(Function(x) x.Identifier.Equals(aIdentifier))
        Dim startCompIndex = InternalDTO.Components.IndexOf(startComp)
        Dim endComp = GetLastChildOf(startComp, InternalDTO.Components)
        Dim endCompIndex = InternalDTO.Components.IndexOf(endComp)
        Dim removedIdentifiers As New List(Of Decimal)
        ' Example: removing B from [A, B, C (child of B), D] collects B and C from indexes 1 to 2,
        ' leaving [A, D] with Sequences 0 and 1.
        For i = startCompIndex To endCompIndex
            removedIdentifiers.Add(InternalDTO.Components(i).Identifier)
        Next
        InternalDTO.Components = InternalDTO.Components.Where(Function(x) Not removedIdentifiers.Contains(x.Identifier)).ToList()
        mComponents = mComponents.Where(Function(x) Not removedIdentifiers.Contains(x.Identifier)).ToList()

        For Each comp In InternalDTO.Components
            comp.Sequence = Convert.ToDecimal(InternalDTO.Components.IndexOf(comp), System.Globalization.CultureInfo.InvariantCulture)
        Next
        ValueChanged(mComponentsPropertyName, InternalDTO.Components)
        NotifyPropertyChanged()
    End Sub

    ''' <summary>
    ''' True only when the runtime type implements all three interfaces that the add methods cast
    ''' to.
    ''' </summary>
    Private Function IsAssignableComponent(ByVal aComponent As ISpecificationComponent) As Boolean
        Dim componentType = aComponent.GetType()

        Return GetType(IHasInternalDTO(Of ComponentFullDTO)).IsAssignableFrom(componentType) AndAlso
               GetType(IHasChangeTracking).IsAssignableFrom(componentType) AndAlso
               GetType(IHasParent(Of IInfoField)).IsAssignableFrom(componentType)
    End Function

    ''' <summary>
    ''' Returns the deepest last descendant, or the component itself if it has none. It scans from
    ''' the component's index for its last direct child, then recurses into that child. Indexes come
    ''' from InternalDTO.Components, so callers pass that same list.
    ''' </summary>
    Private Function GetLastChildOf(ByVal aParentComponent As ComponentFullDTO, ByVal aComponentList As List(Of ComponentFullDTO)) As ComponentFullDTO
        Dim parentIndex = InternalDTO.Components.IndexOf(aParentComponent)
        Dim prevcomp As ComponentFullDTO = Nothing
        Dim newComponent As ComponentFullDTO
        For i = parentIndex To aComponentList.Count - 1
            If aComponentList(i).ParentIdentifier = aParentComponent.Identifier Then
                prevcomp = InternalDTO.Components(i)
            End If
        Next
        If prevcomp Is Nothing Then
            newComponent = aParentComponent
        Else
            newComponent = GetLastChildOf(prevcomp, aComponentList)
        End If
        Return newComponent
    End Function

    ''' <summary>
    ''' True when this list, any component or any attribute has a non-empty change set.
    ''' </summary>
    Private Function HasChanges() As Boolean
        Dim changeSet = DirectCast(Me, IHasChangeTracking).ChangeSet
        If Not changeSet Is Nothing AndAlso changeSet.Any() Then
            Return True
        End If
        For Each component In mComponents
            Dim cs As Dictionary(Of String, Object) = DirectCast(component, IHasChangeTracking).ChangeSet
            If Not cs Is Nothing AndAlso cs.Any() Then
                Return True
            End If
            For Each attr In component.Attributes
                Dim attrs As Dictionary(Of String, Object) = DirectCast(attr, IHasChangeTracking).ChangeSet
                If Not attrs Is Nothing AndAlso attrs.Any() Then
                    Return True
                End If
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Adds one ComponentChangeDTO per changed component property, except the allergens property,
    ''' and one per changed attribute, with its ID. When anything changed it always writes the full
    ''' DTO list; it writes the cell list only when that list is not empty.
    ''' </summary>
    Public Sub SyncChanges() Implements IHasNestedObjectsWithChangeTracking.SyncChanges

        If HasChanges() Then
            Dim changedCells As New List(Of ComponentChangeDTO)
            For Each component In mComponents
                Dim cs As Dictionary(Of String, Object) = DirectCast(component, IHasChangeTracking).ChangeSet
                If Not cs Is Nothing AndAlso cs.Any() Then
                    For Each changedProp In cs
                        If changedProp.Key <> SpecificationComponent.AllergensPropertyName Then
                            changedCells.Add(New ComponentChangeDTO With {.Identifier = component.Identifier,
                                                                          .Property = changedProp.Key})
                        End If
                    Next
                End If
                For Each attr In component.Attributes
                    Dim attrs As Dictionary(Of String, Object) = DirectCast(attr, IHasChangeTracking).ChangeSet
                    If Not attrs Is Nothing AndAlso attrs.Any() Then
                        changedCells.Add(New ComponentChangeDTO With {.Identifier = component.Identifier,
                                                                      .AttributeID = attr.ID})
                    End If
                Next
            Next
            DirectCast(Me, IHasChangeTracking).ChangeSet(mComponentsPropertyName) = Me.InternalDTO.Components
            If changedCells.Any() Then
                DirectCast(Me, IHasChangeTracking).ChangeSet(mChangedCellsKey) = changedCells
            End If
        End If
    End Sub

    ''' <summary>
    ''' Pushes the new tracking state down to every current component and its attributes.
    ''' </summary>
    Friend Overrides Sub ChangeTrackingStateChanged(aEnabled As Boolean)
        For Each component In mComponents
            DirectCast(component, IHasChangeTracking).ChangeTrackingEnabled = aEnabled
            For Each attr In component.Attributes
                DirectCast(attr, IHasChangeTracking).ChangeTrackingEnabled = aEnabled
            Next
        Next
    End Sub

    ''' <summary>
    ''' Saves through the owning info field when there is one, then stores the current DTO as the
    ''' base copy.
    ''' </summary>
    Friend Overrides Sub CommitChanges()
        If Not mInfoField Is Nothing Then
            InstanceAPI.SaveInfoField(mInfoField)
        End If
        MyBase.UpdateCopy(Me.InternalDTO)
    End Sub

    ''' <summary>
    ''' Only lists already built are updated. Unloaded layout details get the current API when
    ''' LayoutDetails first builds them.
    ''' </summary>
    Protected Overrides Sub PropagateAPI(ByVal aApi As IAPI)
        If Not Me.mComponents Is Nothing Then
            For Each item In mComponents
                item.SetAPIInstance(aApi)
            Next
        End If
        If Not Me.mLayoutDetails Is Nothing Then
            For Each item In mLayoutDetails
                item.SetAPIInstance(aApi)
            Next
        End If
    End Sub

End Class

End Namespace
