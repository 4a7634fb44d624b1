' Wraps a grid DTO's SpecSet as a list of parameter specification wrappers that stay parallel to
' it, and keeps lists of added and removed Sequence values. AddParameterSpecification and
' RemoveParameterSpecification change the DTO list and the wrapper list together and report the
' new SpecSet through ValueChanged. SyncChanges then gathers the grid's own changes and those of
' each specification and attribute into this object's ChangeSet under fixed keys.
' ChangeTrackingStateChanged passes the tracking flag down to every specification and attribute.
' CommitChanges saves the owning info field and refreshes the base copy.
Imports RnD.Model.EF
Imports System.Reflection
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Utilities
Imports RnD.Common
Imports RnD.Common.Exceptions
Imports RnD.Common.Enumerations
Imports RnD.Model
Imports RnD.Model.BaseTypes

Public Class ParameterProfileSpecificationGrid
    Inherits CustomizationObjectWithChangeTracking(Of PPSGGridFullDTO, RnDvSpIi)
    Implements IParameterProfileSpecificationGrid, IHasNestedObjectsWithChangeTracking

    ''' <summary>
    ''' Derived from the SpecSet lambda, so it follows any rename of that property; used both as the
    ''' ValueChanged name and as a ChangeSet key.
    ''' </summary>
    Private Shared mParameterSpecificationsPropertyName As String = Utils.GetPropertyName(Of PPSGGridFullDTO, ICollection(Of ParameterPPSGFullDTO))(Function(x) x.SpecSet)
    Private Shared mAddedParameterSpecificationsPropertyName As String = "AddedParameterSpecifications"
    Private Shared mRemovedParameterSpecificationsPropertyName As String = "RemovedParameterSpecifications"
    ''' <summary>
    ''' NameOf yields the member name "ModifiedPPSGs", the ChangeSet key under which per-cell
    ''' changes are stored.
    ''' </summary>
    Private Shared ReadOnly mChangedCellsKey As String = NameOf(PPSGAction.ModifiedPPSGs)

    ''' <summary>
    ''' Becomes the Parent of each added specification and is the object saved in CommitChanges.
    ''' </summary>
    Private mInfoField As IInfoField

    Public ReadOnly Property ParameterSpecifications As IReadOnlyCollection(Of IParameterSpecification) Implements IParameterProfileSpecificationGrid.ParameterSpecifications
        Get
            Return mParameterSpecifications.AsReadOnly()
        End Get
    End Property

    Public Sub New(aParameterSpecSetGrid As PPSGGridFullDTO, aInfoField As IInfoField, aAPI As API.IAPI)
        MyBase.New(aParameterSpecSetGrid, aAPI)

        ' Replaces SpecSet with a List built from it, so the later Add and the reassignment in
        ' RemoveParameterSpecification act on a collection this class created, whatever collection
        ' type came in.
        InternalDTO.SpecSet = InternalDTO.SpecSet.ToList()
        mParameterSpecifications = WrapperConverter.GetParameterSpecifications(InternalDTO.SpecSet, aInfoField, aAPI).ToList()
        mInfoField = aInfoField
        mAddedParameterSpecifications = New List(Of Decimal)()
        mRemovedParameterSpecifications = New List(Of Decimal)()
    End Sub

    Public Sub AddParameterSpecification(aParameterSpecificationToAdd As IParameterSpecification) Implements IParameterProfileSpecificationGrid.AddParameterSpecification
        If aParameterSpecificationToAdd Is Nothing Then Throw New ArgumentNullException(NameOf(aParameterSpecificationToAdd))

        ' The three casts below need the object to implement all three interfaces; checking first
        ' turns a failed cast into a BusinessException.
        If Not IsAssignableParameterSpecification(aParameterSpecificationToAdd) Then Throw New BusinessException($"Type '{aParameterSpecificationToAdd.GetType().ToString()}' cannot be assigned as Parameter Specification to the PPSG.")


        Dim parameterSpecificationDTO = CType(aParameterSpecificationToAdd, IHasInternalDTO(Of ParameterPPSGFullDTO)).InternalDTO
        ' Both start at 0, so on an empty SpecSet the new entry gets OrderNumber 1 and Sequence 1.
        Dim orderNumberForNewParameterSpecification As Decimal = 0
        Dim sequenceForNewParameterSpecification As Decimal = 0

        For Each parameterSpecification In InternalDTO.SpecSet
            If parameterSpecification.OrderNumber > orderNumberForNewParameterSpecification Then
                orderNumberForNewParameterSpecification = parameterSpecification.OrderNumber
            End If
        Next

        For Each parameterSpecification In InternalDTO.SpecSet
            If parameterSpecification.Sequence > sequenceForNewParameterSpecification Then
                sequenceForNewParameterSpecification = parameterSpecification.Sequence
            End If
        Next

        ' One more than the largest existing value: with OrderNumbers 1, 3, 2 and Sequences 10, 11
        ' the new entry gets OrderNumber 4 and Sequence 12.
        parameterSpecificationDTO.OrderNumber = orderNumberForNewParameterSpecification + 1
        parameterSpecificationDTO.Sequence = sequenceForNewParameterSpecification + 1

        InternalDTO.SpecSet.Add(parameterSpecificationDTO)
        CType(aParameterSpecificationToAdd, IHasParent(Of IInfoField)).Parent = mInfoField
        ' The new specification and its attributes take this grid's current tracking flag, so
        ' their edits are recorded exactly when the grid's are.
        CType(aParameterSpecificationToAdd, IHasChangeTracking).ChangeTrackingEnabled = ChangeTrackingEnabled
        aParameterSpecificationToAdd.Attributes.Cast(Of IHasChangeTracking)().ToList().ForEach(Sub(x) x.ChangeTrackingEnabled = ChangeTrackingEnabled)


        mParameterSpecifications.Add(aParameterSpecificationToAdd)
        ' Recorded by Sequence, the same key that removal and the change DTOs use.
        mAddedParameterSpecifications.Add(parameterSpecificationDTO.Sequence)

        ValueChanged(mParameterSpecificationsPropertyName, InternalDTO.SpecSet)
        NotifyPropertyChanged()
    End Sub

    Public Sub RemoveParameterSpecification(aSequence As Decimal) Implements IParameterProfileSpecificationGrid.RemoveParameterSpecification
        ' Looked up in the wrapper list; an unknown Sequence throws before anything is changed.
        Dim parameterSpecificationToDelete As IParameterSpecification = ParameterSpecifications.FirstOrDefault(Function(x) x.Sequence.Equals(aSequence))

        If parameterSpecificationToDelete Is Nothing Then
            Throw New BusinessException($"Parameter Specification with Sequence {aSequence} is not part of the List!")
        End If

        CType(parameterSpecificationToDelete, IHasParent(Of IInfoField)).Parent = Nothing
        ' Detached and no longer tracked, so later edits to the removed object do not reach this
        ' grid's changes.
        CType(parameterSpecificationToDelete, IHasChangeTracking).ChangeTrackingEnabled = False
        ' First throws if the DTO list has no entry with this Sequence, even when the wrapper list
        ' had one.
        Dim managedParameterSpecification = InternalDTO.SpecSet.First(Function(x) x.Sequence.Equals(aSequence))


        ' Filtering removes every entry with this Sequence from both lists, and it builds new
        ' lists instead of removing items in place.
        InternalDTO.SpecSet = InternalDTO.SpecSet.Where(Function(x) x.Sequence <> managedParameterSpecification.Sequence).ToList()

        mParameterSpecifications = mParameterSpecifications.Where(Function(x) x.Sequence <> managedParameterSpecification.Sequence).ToList()
        ' A specification added and then removed before syncing appears in both the added and the
        ' removed lists.
        mRemovedParameterSpecifications.Add(aSequence)

        ValueChanged(mParameterSpecificationsPropertyName, InternalDTO.SpecSet)
        NotifyPropertyChanged()
    End Sub

    Private Function IsAssignableParameterSpecification(aParameterSpecification As IParameterSpecification) As Boolean
        Dim parameterSpecificationType = aParameterSpecification.GetType()
        Return GetType(IHasInternalDTO(Of ParameterPPSGFullDTO)).IsAssignableFrom(parameterSpecificationType) AndAlso
                GetType(IHasChangeTracking).IsAssignableFrom(parameterSpecificationType) AndAlso
                GetType(IHasParent(Of IInfoField)).IsAssignableFrom(parameterSpecificationType)
    End Function

    ''' <summary>
    ''' Returns True at the first non-empty ChangeSet, checking the grid itself, then each
    ''' specification, then each of its attributes; a Nothing ChangeSet counts as no change.
    ''' </summary>
    Private Function HasChanges() As Boolean
        If CType(Me, IHasChangeTracking).ChangeSet IsNot Nothing AndAlso CType(Me, IHasChangeTracking).ChangeSet.Any Then
            Return True
        End If

        For Each parameterSpecification In mParameterSpecifications
            If CType(parameterSpecification, IHasChangeTracking).ChangeSet IsNot Nothing AndAlso CType(parameterSpecification, IHasChangeTracking).ChangeSet.Any Then
                Return True
            End If
            For Each attribute As IAttribute In parameterSpecification.Attributes
                If CType(attribute, IHasChangeTracking).ChangeSet IsNot Nothing AndAlso CType(attribute, IHasChangeTracking).ChangeSet.Any Then
                    Return True
                End If
            Next
        Next

        Return False
    End Function

    Private mParameterSpecifications As List(Of IParameterSpecification) = Nothing
    Private mAddedParameterSpecifications As List(Of Decimal) = Nothing
    Private mRemovedParameterSpecifications As List(Of Decimal) = Nothing

    Public Sub SyncChanges() Implements IHasNestedObjectsWithChangeTracking.SyncChanges
        If HasChanges() Then
            ' One entry per changed property of a specification, keyed by its Sequence; property
            ' values are turned into strings so that every change fits StringValue.
            Dim changes = New List(Of PPSGChangeDTO)
            For Each parameterSpecification In mParameterSpecifications
                If CType(parameterSpecification, IHasChangeTracking).ChangeSet IsNot Nothing AndAlso CType(parameterSpecification, IHasChangeTracking).ChangeSet.Any Then
                    For Each Item In CType(parameterSpecification, IHasChangeTracking).ChangeSet
                        Dim value As String = Nothing
                        If Item.Value IsNot Nothing Then
                            If Item.Value.GetType() Is GetType(Double) Then
                                Dim doubleValue As Double = CDbl(Item.Value)
                                '' Symbolic Link Property should be saved with DOT!
                                value = doubleValue.ToString(System.Globalization.CultureInfo.InvariantCulture)
                            ElseIf Item.Value.GetType() Is GetType(Decimal) Then
                                Dim decimalValue As Decimal = CDec(Item.Value)
                                '' Symbolic Link Property should be saved with DOT!
                                value = decimalValue.ToString(System.Globalization.CultureInfo.InvariantCulture)
                            Else
                                ' Any other non-null type uses its own ToString, which can depend
                                ' on the current culture.
                                value = Item.Value.ToString()
                            End If
                        Else
                            value = Nothing
                        End If
                        changes.Add(New PPSGChangeDTO() With {.Identifier = parameterSpecification.Sequence, .Property = Item.Key, .StringValue = value})
                    Next
                End If
                For Each attribute As IAttribute In parameterSpecification.Attributes
                    If CType(attribute, IHasChangeTracking).ChangeSet IsNot Nothing AndAlso CType(attribute, IHasChangeTracking).ChangeSet.Any Then
                        ' For attributes the entry carries the attribute's current Value, not the
                        ' ChangeSet contents, and sets AttributeID in place of Property.
                        changes.Add(New PPSGChangeDTO() With {.Identifier = parameterSpecification.Sequence, .AttributeID = attribute.ID, .StringValue = attribute.Value})
                    End If
                Next
            Next

            ' The full SpecSet and both Sequence lists are written whenever anything changed, even
            ' when only a nested value changed.
            CType(Me, IHasChangeTracking).ChangeSet(mParameterSpecificationsPropertyName) = InternalDTO.SpecSet
            CType(Me, IHasChangeTracking).ChangeSet(mAddedParameterSpecificationsPropertyName) = mAddedParameterSpecifications
            CType(Me, IHasChangeTracking).ChangeSet(mRemovedParameterSpecificationsPropertyName) = mRemovedParameterSpecifications

            ' The per-cell key is written only when at least one specification or attribute change
            ' was found.
            If changes.Any() Then
                CType(Me, IHasChangeTracking).ChangeSet(mChangedCellsKey) = changes
            End If
        End If
    End Sub

    ''' <summary>
    ''' Pushes the grid's new tracking state to each specification and its attributes, so the nested
    ''' objects follow the grid's flag.
    ''' </summary>
    Friend Overrides Sub ChangeTrackingStateChanged(aEnabled As Boolean)
        For Each parameterSpecification In mParameterSpecifications
            CType(parameterSpecification, IHasChangeTracking).ChangeTrackingEnabled = aEnabled
            For Each attribute In parameterSpecification.Attributes
                CType(attribute, IHasChangeTracking).ChangeTrackingEnabled = aEnabled
            Next
        Next
    End Sub

    Friend Overrides Sub CommitChanges()
        ' Saving goes through the info field rather than the grid; UpdateCopy afterwards takes the
        ' current DTO as the new base copy.
        InstanceAPI.SaveInfoField(mInfoField)
        UpdateCopy(InternalDTO)
    End Sub

    Protected Overrides Sub PropagateAPI(aApi As API.IAPI)
        ' The wrapper list is assigned only after the base constructor returns, so a call made
        ' during base construction would find it Nothing.
        If mParameterSpecifications IsNot Nothing Then
            For Each parameterSpecification In mParameterSpecifications
                parameterSpecification.SetAPIInstance(aApi)
            Next
        End If
    End Sub

End Class
