' Builds CompareLogic comparers from the CompareNetObjects library for checking DTOs. The
' type-based overload starts from the unlimited base comparer and ignores every public instance
' property whose type is a non-sealed class or interface. It then adds exclusions for a few
' specific DTO types and finally registers a DateTimeOffset comparer. Strings, enums and value
' types are therefore still compared, while nested objects and collections are skipped. IsNotNull
' is a separate helper that checks a set of values for emptiness.
Imports KellermanSoftware.CompareNetObjects
Imports KellermanSoftware.CompareNetObjects.TypeComparers
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common

Namespace Utilities
Public Class CompareObjectsUtils

    Friend Shared Function GetObjectComparer(aType As Type) As CompareLogic

        Dim lObjectComparer = GetObjectComparer()
        lObjectComparer.Config.MembersToIgnore.AddRange(GetNestedPropertyNames(aType))

        Select Case aType
            Case GetType(InfoFieldDTO)
                lObjectComparer.Config.MembersToIgnore.Add(Utils.GetPropertyName(Of InfoFieldDTO, List(Of DocumentDTO))(
                        Function(x) x.Documents))
            Case GetType(AttributeDTO)
                lObjectComparer.Config.MembersToIgnore.Add(Utils.GetPropertyName(Of AttributeDTO, ValueList(Of ValueListBaseDTO))(
                                                               Function(x) x.ValueList))
            Case GetType(MethodCellHeaderDTO)
                lObjectComparer.Config.MembersToIgnore.Add(Utils.GetPropertyName(Of MethodCellHeaderDTO, ValueList(Of ValueListBaseDTO))(
                                                               Function(x) x.ValueList))
        End Select

        SpecifyCustomComparer(lObjectComparer)

        Return lObjectComparer
    End Function

    Friend Shared Function GetObjectComparer(Optional aMaxDifferences? As Integer = Nothing) As CompareLogic
        Dim lObjectComparer As New CompareLogic()
        ' Without an argument the limit is Integer.MaxValue, so the comparison collects every
        ' difference; GetObjectComparer(5) stops after five.
        lObjectComparer.Config.MaxDifferences = If(aMaxDifferences IsNot Nothing, aMaxDifferences.Value, Integer.MaxValue)
        Return lObjectComparer
    End Function

    Private Shared Function GetNestedPropertyNames(aType As Type) As IEnumerable(Of String)
        ' A List(Of DocumentDTO) property is ignored, while String (sealed), DateTimeOffset (a
        ' structure) and enum properties stay in the comparison.
        Return aType.GetProperties(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public).Where(
            Function(aX) Not aX.PropertyType.IsEnum AndAlso (aX.PropertyType.IsClass OrElse aX.PropertyType.IsInterface) AndAlso Not aX.PropertyType.IsSealed).Select(
            Function(aY) aY.Name)
    End Function

    Private Shared Sub SpecifyCustomComparer(lObjectComparer As CompareLogic)
        lObjectComparer.Config.CustomComparers.Add(New CustomDateTimeOffsetComparer())
    End Sub

    Public Shared Function IsNotNull(ParamArray aObjects As Object()) As Boolean
        For Each lObject As Object In aObjects
            ' Each value is turned into text, so Nothing and any value whose ToString is empty,
            ' such as "", make the result False; an empty argument list gives True.
            If String.IsNullOrEmpty($"{lObject}") Then
                Return False
            End If
        Next
        Return True
    End Function

End Class

Friend Class CustomDateTimeOffsetComparer
    Inherits BaseTypeComparer

    Public Sub New()
        MyBase.New(RootComparerFactory.GetRootComparer())
    End Sub

    Public Overrides Sub CompareType(parms As CompareParms)
        CompareTypeInternal(parms.Result, parms.Object1, parms.Object2, parms.BreadCrumb)
    End Sub

    Public Sub CompareTypeInternal(aObjectComparer As ComparisonResult, Object1 As Object, Object2 As Object, aPropertyName As String)
        ' DateTimeOffset.Equals compares the UTC instant, so 10:00 +02:00 and 08:00 +00:00 count
        ' as equal and add no Difference.
        If Not Object1.Equals(Object2) Then
            Dim lDifference = New Difference() With {
                .ActualName = "Actual",
                .ExpectedName = "Expected",
                .Object1Value = Object1.ToString(),
                .Object2Value = Object2.ToString(),
                .PropertyName = aPropertyName
            }
            aObjectComparer.Differences.Add(lDifference)
        End If
    End Sub

    Public Overrides Function IsTypeMatch(type1 As Type, type2 As Type) As Boolean
        Return type1 Is GetType(DateTimeOffset) And type2 Is GetType(DateTimeOffset)
    End Function

End Class

End Namespace
