Imports RnD
Imports RnD.Attributes
Imports RnD.Common.Enums
Imports RnD.Model
Imports Xunit

Public Class Part003Tests

    ''' <summary>
    ''' The attribute supplies the short description and the two function types that the first test
    ''' reads back through BaseCustomFunction.
    ''' </summary>
    <CustomFunction("myCalculation", CustomFunctionType.UniversalCustomAction, CustomFunctionType.InfoFieldCustomValidation)>
    Private Class MyCalculation
        Inherits BaseCustomFunction
    End Class

    <Fact>
    Public Sub CustomFunctionIsDescribedByItsAttribute()
        Dim lFunction As New MyCalculation()

        Assert.Equal("myCalculation", lFunction.ShortDescription)
        ' Assert.Equal compares the arrays element by element, so the types must come back in the
        ' order the attribute lists them.
        Assert.Equal({CustomFunctionType.UniversalCustomAction, CustomFunctionType.InfoFieldCustomValidation}, lFunction.CustomFunctionType)
    End Sub

    <Fact>
    Public Sub CustomFunctionTellsTheKindOfObject()
        Dim lFunction As New MyCalculation()

        ' IsOf is directional: it holds when the second type derives from the first, and fails
        ' when the arguments are swapped.
        Assert.True(lFunction.IsOf(GetType(BaseValueType), GetType(NumericValue)))
        Assert.False(lFunction.IsOf(GetType(NumericValue), GetType(BaseValueType)))
        ' DecimalValue is accepted as an IValueType but not as a NumericValue.
        Assert.True(lFunction.IsLike(Of IValueType)(GetType(DecimalValue)))
        Assert.False(lFunction.IsLike(Of NumericValue)(GetType(DecimalValue)))
    End Sub

    <Fact>
    Public Sub ValueWithoutValueIsRefused()
        ' Passing Nothing to either value constructor must raise InvalidValueException.
        Assert.Throws(Of InvalidValueException)(Function() New NumericValue(Nothing))
        Assert.Throws(Of InvalidValueException)(Function() New DecimalValue(Nothing))
    End Sub

End Class
