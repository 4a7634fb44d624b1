Imports System.Reflection
Imports System.Runtime.Serialization
Imports RnD.BusinessLayer.EF.Request
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports Xunit

Public Class Part016RequestTests

    ''' <summary>
    ''' The comparer that merges a sample's profile and template attributes tells the same
    ''' attribute on two parameter groups apart, so neither group's row is dropped.
    ''' </summary>
    <Fact>
    Public Sub SampleAttributeComparer_KeepsTheSameAttributeOfTwoGroups()
        Dim lType = GetType(RequestSample).GetNestedType("RndvScPgAuEqualityComparer", BindingFlags.NonPublic)
        Dim lComparer = DirectCast(Activator.CreateInstance(lType, True), IEqualityComparer(Of RndvScPgAu))
        Dim lFirstGroup = New RndvScPgAu With {.AU = 7D, .PG = 1D, .PGNODE = 1000000D}
        Dim lSecondGroup = New RndvScPgAu With {.AU = 7D, .PG = 2D, .PGNODE = 1000000D}

        Assert.Equal(2, {lFirstGroup, lSecondGroup}.Distinct(lComparer).Count())
    End Sub

    ''' <summary>
    ''' A request info field whose value alone changes counts as changed, so the update raises
    ''' INFO_VALUE_CHANGED.
    ''' </summary>
    <Fact>
    Public Sub RequestInfoFieldMapping_ReportsAChangedValue()
        Dim lType = GetType(RequestSample).Assembly.GetType("RnD.BusinessLayer.EF.Request.RequestInfoCards", True)
        Dim lInfoCards = FormatterServices.GetUninitializedObject(lType)
        Dim lMapInfoField = lType.GetMethod("MapInfoField", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim lStored = New RndvRqIi With {.RQ = 1D, .IC = 2D, .ICNODE = 3D, .II = 4D, .IINODE = 5D, .IIVALUE = "old"}
        Dim lChanged = New InfoFieldDTO With {.ParentId = 1D, .InfoCard = 2D, .InfoCardNodeNumber = 3D, .ID = 4D,
                                              .InfoFieldNodeNumber = 5D, .InfoFieldValue = "new"}

        Assert.True(CBool(lMapInfoField.Invoke(lInfoCards, New Object() {lChanged, lStored})))
    End Sub

End Class
