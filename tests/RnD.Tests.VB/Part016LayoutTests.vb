Imports System.Reflection
Imports RnD.BusinessLayer.EF.Layout
Imports RnD.Common.Enums
Imports Xunit

Public Class Part016LayoutTests

    ''' <summary>A read-only (fixed text) cell in a layout column is shown as fixed text, not as a date and time control.</summary>
    <Fact>
    Public Sub GetDisplayType_OfAFixedTextCell_IsFixedText()
        Dim lGetDisplayType = GetType(WellLayoutConfiguration).GetMethod("GetDisplayType", BindingFlags.Instance Or BindingFlags.NonPublic)
        Assert.Equal(DisplayType.FixedText, DirectCast(lGetDisplayType.Invoke(New WellLayoutConfiguration(Nothing), New Object() {CellType.FixedTextBox}), DisplayType))
    End Sub

End Class
