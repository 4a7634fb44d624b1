Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Enums
Imports Xunit

Public Class Part017Tests

    Private Shared Function NewMethod(aAccessRight As AccessRight, aStatusAllowModify As AllowModify) As MixedMethodDTO
        Dim lMethod As New MixedMethodDTO With {.AccessRight = aAccessRight}
        DirectCast(lMethod, IHasAllowModify).AllowModify = aStatusAllowModify
        Return lMethod
    End Function

    <Fact>
    Public Sub ComputedAllowModifyComposesAccessRightAndStatus()
        Assert.Equal(AllowModify.Modify, NewMethod(AccessRight.Write, AllowModify.Yes).ComputedAllowModify)
        Assert.Equal(AllowModify.VisibleChildsModify, NewMethod(AccessRight.Read, AllowModify.Yes).ComputedAllowModify)
        Assert.Equal(AllowModify.VisibleChildsModify, NewMethod(AccessRight.Write, AllowModify.ReadOnly).ComputedAllowModify)
        Assert.Equal(AllowModify.NoModify, NewMethod(AccessRight.Read, AllowModify.NoModify).ComputedAllowModify)
        Assert.Equal(AllowModify.NoModify, NewMethod(AccessRight.NoAccess, AllowModify.Yes).ComputedAllowModify)
    End Sub

    <Fact>
    Public Sub OwnAllowModifyOtherThanNoModifyIsKept()
        Dim lMethod = NewMethod(AccessRight.NoAccess, AllowModify.NoModify)
        lMethod.AllowModify = AllowModify.InTransition

        Assert.Equal(AllowModify.InTransition, lMethod.ComputedAllowModify)
    End Sub

    <Fact>
    Public Sub DeepCopyDispatchesOnTheRuntimeType()
        Dim lSource As New MixedMethodDTO With {.Sample = 5, .Description = "pH", .AllowModify = AllowModify.ReadOnly}
        Dim lTarget As New MixedMethodDTO

        DeepCopy.Copy(lSource, lTarget)

        Assert.Equal(5D, lTarget.Sample)
        Assert.Equal("pH", lTarget.Description)
        Assert.Equal(AllowModify.ReadOnly, lTarget.AllowModify)
    End Sub

    <Fact>
    Public Sub DeepCopyOntoATargetReturnsThatTarget()
        Dim lTimePoint As New StudyTimePointDTO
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

        Dim lData = lChild.ClearDataBeforeCopy()
        Assert.Null(lChild.Parent)

        lChild.RestoreDataAfterCopy(lData)
        Assert.Same(lParent, lChild.Parent)
    End Sub

End Class
