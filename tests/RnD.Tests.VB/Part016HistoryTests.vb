Imports RnD.BusinessLayer.EF
Imports RnD.Common.Model
Imports Xunit

Public Class Part016HistoryTests

    Public Class Holder
        Public Property Value As Object
    End Class

    ''' <summary>A nested path whose segments repeat a name follows every segment, so "Value.Value" reads the inner holder's value.</summary>
    <Fact>
    Public Sub GetValueByPropertyName_PathRepeatingAName_FollowsEachSegment()
        Dim lHolder As New Holder With {.Value = New Holder With {.Value = "inner"}}
        Dim lManager = GetType(HistoryDynamicQueryBuilder).Assembly.GetType("RnD.BusinessLayer.EF.History.HistoryManager")
        Dim lSuccess = [Enum].ToObject(lManager.GetNestedType("EvaluationResult"), 0)
        Assert.Equal("inner", lManager.GetMethod("GetValueByPropertyName").Invoke(Nothing, New Object() {lHolder, "Value.Value", lSuccess}))
    End Sub

    ''' <summary>A text key keeps its leading zeros as a quoted literal in the merged history query.</summary>
    <Fact>
    Public Sub MergedHistoryQuery_TextKey_IsQuoted()
        Dim lQuery = New HistoryDynamicQueryBuilder().BuildMergedDynamicQuery(New List(Of PrimaryKey) From {New PrimaryKey("CODE", "007")}, New List(Of String) From {"RndvSpHs"})
        Assert.Contains("= '007'", lQuery)
        Assert.DoesNotContain("7M", lQuery)
    End Sub

End Class
