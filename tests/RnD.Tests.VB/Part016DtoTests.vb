Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports Xunit

Public Class Part016DtoTests

    <Fact>
    Public Sub RequestClassesMatchByTheirRequestType()
        Dim lOld As New RequestClassDTO With {.RequestType = "STAB", .Description = "Stability"}
        Assert.True(lOld = New RequestClassDTO With {.RequestType = "STAB", .Description = "Renamed"})
        Assert.True(lOld <> New RequestClassDTO With {.RequestType = "QC"})
        Assert.False(lOld = Nothing)
    End Sub

    <Fact>
    Public Sub ASampleTypeMapsToItsDtoAndBackToTheRecord()
        Dim lRecord As New RndvSt With {.ST = 12D, .VERSION = 2D, .SHORT_DESC = "Tablet", .SHELF_LIFE_VAL = 36D, .SHELF_LIFE_UNIT = "MONTH"}
        Dim lDto As SampleTypeFullDTO = CustomMapper.Map(lRecord, CType(Nothing, SampleTypeFullDTO))
        Assert.Equal(12D, lDto.ID)

        lDto.ShortDescription = "Capsule"
        Dim lTarget As New RndvSt
        Assert.Same(lTarget, CustomMapper.Map(lDto, lTarget))
        Assert.Equal({12D, 2D, 36D}, {lTarget.ST, lTarget.VERSION, lTarget.SHELF_LIFE_VAL})
        Assert.Equal("Capsule", lTarget.SHORT_DESC)
        Assert.Equal("MONTH", lTarget.SHELF_LIFE_UNIT)
    End Sub

End Class
