' Business operations for condition sets: issuing empty DTOs with fresh identifiers, listing
' headers, loading a full set with its conditions, and saving edits. Update compares the new and
' old DTOs. When they differ, the header row is updated field by field, or inserted if no row with
' that ID exists. Attribute changes are then handled, and condition changes go to the lazily
' created ConditionSetCondition helper together with the set ID.
Imports RnD.Common
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.ConditionSet
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common.Exceptions
Imports RnD.Common.Enums

Namespace ConditionSet
    Public Class ConditionSet
        Inherits EF.Base.BusinessObject
        Implements IConditionSet

        Private mConditionSetConditions As ConditionSetCondition.ConditionSetCondition
        Private mAttributeLink As System.Object = Nothing

        ''' <summary>
        ''' The helper is built on first access with this object's session, so all condition work
        ''' within one save shares that session's context.
        ''' </summary>
        Private ReadOnly Property Conditions As ConditionSetCondition.ConditionSetCondition
            Get
                If mConditionSetConditions Is Nothing Then
                    mConditionSetConditions = New ConditionSetCondition.ConditionSetCondition(Session)
                End If
                Return mConditionSetConditions
            End Get
        End Property

        Friend Sub New(aSession As ISession(Of Global.RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

        Public Function Create() As ConditionSetFullDTO Implements IConditionSet.Create
            Return New ConditionSetFullDTO() With {.ID = SequenceGenerator.GetSequence(Of Global.RnD.Model.EF.RndvCs)}
        End Function

        Public Function GetHeaders() As IQueryable(Of ConditionSetHeaderDTO) Implements IConditionSet.GetHeaders
            ' ToList materialises the whole projected table, so callers filter and sort in memory.
            Return Session.Context.RndvCs.Select(CustomMapper.RndvCs_Dto).ToList.AsQueryable
        End Function

        Public Function GetEmpty() As ConditionSetFullDTO Implements IConditionSet.GetEmpty
            Return New ConditionSetFullDTO() With {.ID = SequenceGenerator.GetSequence(Of Global.RnD.Model.EF.RndvCs)}
        End Function

        Public Function GetFull(aID As Decimal) As ConditionSetFullDTO Implements IConditionSet.GetFull
            Dim FoundRecord = Session.Context.RndvCs.FindFast(Session.Context, aID)

            Dim lconditionSetFullDTO = New ConditionSetFullDTO()

            'Składmay wszystko do DTO
            CustomMapper.Map(FoundRecord, lconditionSetFullDTO)

            lconditionSetFullDTO.Conditions = Conditions.GetConditions(aID)

            Return lconditionSetFullDTO

        End Function


        Public Sub Update(aNewItem As ConditionSetFullDTO, aOldItem As ConditionSetFullDTO) Implements IConditionSet.Update
            ' The header row is looked up only when the comparer reports at least one difference,
            ' so an unchanged header costs no database access.
            Dim lComparisonResult As ComparisonResult = CompareObjectsUtils.GetObjectComparer(GetType(ConditionSetFullDTO)).Compare(aNewItem, aOldItem)
            If lComparisonResult.Differences.Any() Then
                UpdateConditionSetRecord(aNewItem, lComparisonResult)
            End If

            CheckAndSetNestedProperty(Of AttributeDTO)(aNewItem.Attributes, aOldItem.Attributes)

            ' A missing condition list on either side becomes an empty list. For a set whose old
            ' DTO has Nothing, the helper gets the new conditions against an empty list.
            Conditions.Update(If(Not aNewItem.Conditions Is Nothing, aNewItem.Conditions.ToList, New List(Of ConditionSetConditionDTO)), If(Not aOldItem.Conditions Is Nothing, aOldItem.Conditions.ToList, New List(Of ConditionSetConditionDTO)), aNewItem.ID)

        End Sub

        Private Sub UpdateConditionSetRecord(aNewItem As ConditionSetFullDTO, aComparisonResult As ComparisonResult)
            Dim lRecord = Session.Context.RndvCs.FindFast(Session.Context, aNewItem.ID)

            ' No row for the ID means the set is not stored yet, so the whole DTO is inserted
            ' instead.
            If lRecord Is Nothing Then
                InsertConditionSet(aNewItem)
            Else
                Dim lConditionSetDto = New ConditionSetFullDTO()

                'Składmay wszystko do DTO

                CustomMapper.Map(lRecord, lConditionSetDto)

                ' Only the properties reported as differences are overwritten on the DTO built
                ' from the stored row. Mapping it back means fields the user did not change keep
                ' their database values.
                SetObjectDifferenceOnly(aComparisonResult, lConditionSetDto)

                CustomMapper.Map(lConditionSetDto, lRecord)

                Session.Context.Entry(Of Global.RnD.Model.EF.RndvCs)(lRecord).CurrentValues.SetValues(lRecord)

            End If
        End Sub

        Private Sub InsertConditionSet(aConditionSetDto As ConditionSetFullDTO)
            Dim NewRecord = New Global.RnD.Model.EF.RndvCs()
            CustomMapper.Map(aConditionSetDto, NewRecord)

            'Walidacja SHORT_DESC

            If (From lCs In Session.Context.RndvCs Where lCs.SHORT_DESC.ToLower() = NewRecord.SHORT_DESC.ToLower() AndAlso lCs.CS <> NewRecord.CS Select lCs).Any() Then
                ' Raised when a set with a different CS has the same short description ignoring
                ' case, for example "Temp" against an existing "TEMP".
                Throw New BusinessException(GetTranslatedException("SameObjectShortDesc"))
            End If

            Session.Context.RndvCs.AddFast(Session.Context, NewRecord)
        End Sub

    End Class
End Namespace
