Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.SubstitutionSyntax
Imports RnD.SubstitutionSyntax.SubstitutionEvaluators
Imports Xunit

Public Class Part023Tests

    <Fact>
    Public Sub RecognisesSqlVbAndPropertyFormsAndSkipsEscapedBraces()
        Dim lFound = New Substitutions().GetSubstitutions("Id {SQL:select 1} by {VB:Conversion.Round(1)} for {Request.ID} \{not\} end")
        Assert.Equal(New SubstitutionType() {SubstitutionType.SQL, SubstitutionType.VB, SubstitutionType.Property}, lFound.Select(Function(x) x.Type).ToArray())
        Assert.Equal({"select 1", "Conversion.Round(1)", "Request.ID"}, lFound.Select(Function(x) x.Template).ToArray())
        Assert.Equal(3, lFound(0).StartPosition)
        Assert.Equal(16, lFound(0).EndPosition)
    End Sub

    <Fact>
    Public Sub NestedBracesStayInsideTheOuterExpressionAndUnknownPrefixesArePropertyPaths()
        Dim lFound = New Substitutions().GetSubstitutions("{SQL:select {Request.ID}} {XX:abc}")
        Assert.Equal(2, lFound.Count)
        Assert.Equal("select {Request.ID}", lFound(0).Template)
        Assert.Equal(SubstitutionType.Property, lFound(1).Type)
        Assert.Equal("XX:abc", lFound(1).Template)
    End Sub

    <Fact>
    Public Sub UnbalancedBracesEndTheScan()
        Assert.Empty(New Substitutions().GetSubstitutions("a {Request.ID b"))
    End Sub

    <Fact>
    Public Sub SubstitutesFromAValueTableAndGivesNothingWhenAKeyIsMissing()
        Dim lValues As New DataTable()
        lValues.Columns.Add("Key")
        lValues.Columns.Add("Value")
        lValues.Rows.Add("K1", "1")
        lValues.Rows.Add("K2", "2")
        Assert.Equal("a 1 b 2!", New Substitutions().SubstituteWithoutContext("a {K1} b {K2}!", lValues))
        Assert.Equal("", New Substitutions().SubstituteWithoutContext("a {K3}", lValues))
    End Sub

    <Fact>
    Public Sub SubstitutesPropertiesOfTheContextAndUnescapesBraces()
        Dim lContext As New SubstitutionEvaluationContext(Nothing) With {.Request = New RequestFullDTO With {.Description = "D", .ID = 7}, .Sample = New SampleFullDTO With {.SampleClass = "S"}}
        Assert.Equal("Request D (7) of S, kept {x}", New Substitutions().Substitute("Request {Request.Description} ({Request.ID}) of {Sample.SampleClass}, kept \{x\}", lContext))
    End Sub

    <Fact>
    Public Sub PropertyPathsSplitOnDotsOutsideQuotedNames()
        Dim lHelper As New SubstitutionEvaluatorHelper()
        Assert.Equal({"Request", "InfoFields[""a.b""]", "Value"}, lHelper.GetSplittedPartsOfTemplate("Request.InfoFields[""a.b""].Value"))
        Assert.False(lHelper.IsTemplateContainsPropertyAccessOperator("[""a.b""]"))
        Assert.True(lHelper.IsTemplateContainsPropertyAccessOperator("Request.ID"))
    End Sub
End Class
