Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Enums
Imports Xunit

''' <summary>
''' Checks how business-layer DTOs and validation attributes behave: how a method's computed modify
''' right combines its access right with its status, that DeepCopy fills and returns the given
''' target, that a formulation material's parent survives the clear/restore pair around a copy, how
''' the MaxRange attributes count digits, that ToString returns descriptions verbatim, and that
''' EvaluateNestedTypes turns lazy sequences into fixed lists. NewMethod and Passes are helpers used
''' by several facts; the facts share no state.
''' </summary>
Public Class Part017Tests

    ''' <summary>
    ''' Sets the status through the IHasAllowModify interface rather than through the DTO's own
    ''' AllowModify property, which the second fact assigns separately.
    ''' </summary>
    Private Shared Function NewMethod(aAccessRight As AccessRight, aStatusAllowModify As AllowModify) As MixedMethodDTO
        Dim lMethod As New MixedMethodDTO With {.AccessRight = aAccessRight}
        DirectCast(lMethod, IHasAllowModify).AllowModify = aStatusAllowModify
        Return lMethod
    End Function

    <Fact>
    Public Sub ComputedAllowModifyComposesAccessRightAndStatus()
        ' Expected table: Write with status Yes gives Modify. A read-only side on either input
        ' (Read with Yes, or Write with ReadOnly) lowers it to VisibleChildsModify. A NoModify
        ' status or a NoAccess right gives NoModify.
        Assert.Equal(AllowModify.Modify, NewMethod(AccessRight.Write, AllowModify.Yes).ComputedAllowModify)
        Assert.Equal(AllowModify.VisibleChildsModify, NewMethod(AccessRight.Read, AllowModify.Yes).ComputedAllowModify)
        Assert.Equal(AllowModify.VisibleChildsModify, NewMethod(AccessRight.Write, AllowModify.ReadOnly).ComputedAllowModify)
        Assert.Equal(AllowModify.NoModify, NewMethod(AccessRight.Read, AllowModify.NoModify).ComputedAllowModify)
        Assert.Equal(AllowModify.NoModify, NewMethod(AccessRight.NoAccess, AllowModify.Yes).ComputedAllowModify)
    End Sub

    <Fact>
    Public Sub OwnAllowModifyOtherThanNoModifyIsKept()
        ' By the table above, NoAccess with status NoModify would give NoModify, so the own
        ' AllowModify set to InTransition must take precedence over that result.
        Dim lMethod = NewMethod(AccessRight.NoAccess, AllowModify.NoModify)
        lMethod.AllowModify = AllowModify.InTransition

        Assert.Equal(AllowModify.InTransition, lMethod.ComputedAllowModify)
    End Sub

    <Fact>
    Public Sub DeepCopyDispatchesOnTheRuntimeType()
        Dim lSource As New MixedMethodDTO With {.Sample = 5, .Description = "pH", .AllowModify = AllowModify.ReadOnly}
        Dim lTarget As New MixedMethodDTO

        ' Both arguments are MixedMethodDTO. The copy must bring over the decimal Sample, the
        ' Description text and the AllowModify value.
        DeepCopy.Copy(lSource, lTarget)

        Assert.Equal(5D, lTarget.Sample)
        Assert.Equal("pH", lTarget.Description)
        Assert.Equal(AllowModify.ReadOnly, lTarget.AllowModify)
    End Sub

    <Fact>
    Public Sub DeepCopyOntoATargetReturnsThatTarget()
        Dim lTimePoint As New StudyTimePointDTO
        ' Copy must fill and return the very target passed in, not a new instance, for each of the
        ' three DTO types.
        Assert.Same(lTimePoint, DeepCopy.Copy(New StudyTimePointDTO With {.TimePoint = 3D}, lTimePoint))
        Assert.Equal(3D, lTimePoint.TimePoint)

        Dim lCategory As New CategoryDTO
        Assert.Same(lCategory, DeepCopy.Copy(New CategoryDTO With {.Category = "pH"}, lCategory))

        Dim lProfile As New SampleTypeParameterProfileHeaderDTO
        Assert.Same(lProfile, DeepCopy.Copy(New SampleTypeParameterProfileHeaderDTO With {.ShortDescription = "pH"}, lProfile))
    End Sub

    <Fact>
    Public Sub SpecialCopyDetachesAndRestoresTheParentMaterial()
        Dim lParent As New FormulationMaterialDTO
        Dim lChild As New FormulationMaterialDTO With {.Parent = lParent}

        ' Between ClearDataBeforeCopy and RestoreDataAfterCopy the Parent is Nothing. The returned
        ' data is what brings back the same parent instance.
        Dim lData = lChild.ClearDataBeforeCopy()
        Assert.Null(lChild.Parent)

        lChild.RestoreDataAfterCopy(lData)
        Assert.Same(lParent, lChild.Parent)
    End Sub

    Private Shared Function Passes(aAttribute As ValidationAttribute, aValue As Object) As Boolean
        ' ValidationResult.Success is Nothing, so Is tests for a passing result. The context wraps
        ' a bare Object because the test has no owning instance.
        Return aAttribute.GetValidationResult(aValue, New ValidationContext(New Object())) Is ValidationResult.Success
    End Function

    <Fact>
    Public Sub MaxRangeDecimalCountsTheDigitsOfLargeAndNegativeWholeParts()
        ' Whole-part digits are counted against the first argument: 12 digits fit 12, and 23
        ' digits fit 38. -999.5 has three whole digits and passes a limit of 3 with one decimal,
        ' while -1000.5 has four and fails, so the minus sign is not counted.
        Assert.True(Passes(New MaxRangeDecimalAttribute(12, 0), 123456789012D))
        Assert.True(Passes(New MaxRangeDecimalAttribute(38, 0), 12345678901234567890123D))
        Assert.True(Passes(New MaxRangeDecimalAttribute(3, 1), -999.5D))
        Assert.False(Passes(New MaxRangeDecimalAttribute(3, 1), -1000.5D))
    End Sub

    <Fact>
    Public Sub MaxRangeIntParserRejectsAValueBeyondTheIntegerRange()
        ' 12345678901 lies beyond Int32's 2147483647, and the attribute must report it as invalid
        ' rather than throw. 9999.4 has four whole digits and passes a limit of 4.
        Assert.False(Passes(New MaxRangeIntParserAttribute(4), 12345678901D))
        Assert.True(Passes(New MaxRangeIntParserAttribute(4), 9999.4D))
    End Sub

    <Fact>
    Public Sub HistoryDetailsWithATextOldValuePassValidation()
        Dim lHistory As New HistoryDetailsDTO With {.ID = 1, .PropertyName = "Status", .OldValue = "Draft", .NewValue = "Approved"}

        ' validateAllProperties is True, so every property attribute is checked, including those
        ' on OldValue and NewValue holding plain text.
        Assert.True(Validator.TryValidateObject(lHistory, New ValidationContext(lHistory), New List(Of ValidationResult), True))
    End Sub

    <Fact>
    Public Sub ToStringGivesTheDescriptionAsText()
        ' Each text comes back unchanged, braces included, so ToString must not pass it through
        ' String.Format, which would fail on "Flow {". An unset description gives an empty string.
        Assert.Equal("pH {1}", (New AttributeDTO With {.ShortDescription = "pH {1}"}).ToString())
        Assert.Equal("S-{0}", (New SampleHeaderDTO With {.CodeMask = "S-{0}"}).ToString())
        Assert.Equal("Flow {", (New WorkflowHeaderDTO With {.Description = "Flow {"}).ToString())
        Assert.Equal("", New WorksheetTypeHeaderDTO().ToString())
    End Sub

    <Fact>
    Public Sub EvaluateNestedTypesKeepsOneListOfEachLazySequence()
        ' Select over a range is lazy: every enumeration would build new DTOs, so First() called
        ' twice would return different instances unless EvaluateNestedTypes stored a materialised
        ' list.
        Dim lSample As New SampleFullDTO With {.LocationTypes = Enumerable.Range(1, 2).Select(Function(i) New LocationTypeDTO)}
        Dim lSampleType As New SampleTypeFullDTO With {.SubSamples = Enumerable.Range(1, 2).Select(Function(i) New SampleTypeSampleTypeFullDTO)}

        lSample.EvaluateNestedTypes()
        lSampleType.EvaluateNestedTypes()

        Assert.Same(lSample.LocationTypes.First(), lSample.LocationTypes.First())
        Assert.Same(lSampleType.SubSamples.First(), lSampleType.SubSamples.First())
    End Sub

End Class
