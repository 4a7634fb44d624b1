Imports RnD.SubstitutionSyntax
Imports Xunit

Public Class Part023Tests

    <Fact>
    Public Sub PropertyPathsSplitOnDotsOutsideQuotedNames()
        Dim lHelper As New SubstitutionEvaluatorHelper()
        Assert.Equal({"Request", "InfoFields[""a.b""]", "Value"}, lHelper.GetSplittedPartsOfTemplate("Request.InfoFields[""a.b""].Value"))
        Assert.False(lHelper.IsTemplateContainsPropertyAccessOperator("InfoFields[""a.b""]"))
        Assert.True(lHelper.IsTemplateContainsPropertyAccessOperator("Request.ID"))
    End Sub
End Class
