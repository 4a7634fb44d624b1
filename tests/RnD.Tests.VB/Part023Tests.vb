Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.SubstitutionSyntax
Imports RnD.SubstitutionSyntax.SubstitutionEvaluators
Imports Xunit

''' <summary>
''' Tests of template substitution: finding brace expressions, classifying them as SQL, VB or
''' property paths, and replacing them from a value table or an evaluation context.
''' </summary>
Public Class Part023Tests

    <Fact>
    Public Sub RecognisesSqlVbAndPropertyFormsAndSkipsEscapedBraces()
        Dim lFound = New Substitutions().GetSubstitutions("Id {SQL:select 1} by {VB:Conversion.Round(1)} for {Request.ID} \{not\} end")
        Assert.Equal(New SubstitutionType() {SubstitutionType.SQL, SubstitutionType.VB, SubstitutionType.Property}, lFound.Select(Function(x) x.Type).ToArray())
        Assert.Equal({"select 1", "Conversion.Round(1)", "Request.ID"}, lFound.Select(Function(x) x.Template).ToArray())
        ' "Id " is three characters, so the brace opens at index 3; "{SQL:select 1}" is 14
        ' characters long, so EndPosition 16 is the index of the closing brace itself.
        Assert.Equal(3, lFound(0).StartPosition)
        Assert.Equal(16, lFound(0).EndPosition)
    End Sub

    <Fact>
    Public Sub NestedBracesStayInsideTheOuterExpressionAndUnknownPrefixesArePropertyPaths()
        ' The inner {Request.ID} stays inside the SQL template rather than being listed on its
        ' own. "XX:" is not a known prefix, so the whole text, prefix included, becomes a property
        ' path.
        Dim lFound = New Substitutions().GetSubstitutions("{SQL:select {Request.ID}} {XX:abc}")
        Assert.Equal(2, lFound.Count)
        Assert.Equal("select {Request.ID}", lFound(0).Template)
        Assert.Equal(SubstitutionType.Property, lFound(1).Type)
        Assert.Equal("XX:abc", lFound(1).Template)
    End Sub

    <Fact>
    Public Sub UnbalancedBracesEndTheScan()
        ' An unclosed brace yields no substitutions at all, not the ones found before it.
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
        ' One missing key empties the whole result rather than leaving its placeholder in place.
        Assert.Equal("", New Substitutions().SubstituteWithoutContext("a {K3}", lValues))
    End Sub

    <Fact>
    Public Sub SubstitutesPropertiesOfTheContextAndUnescapesBraces()
        Dim lContext As New SubstitutionEvaluationContext(Nothing) With {.Request = New RequestFullDTO With {.Description = "D", .ID = 7}, .Sample = New SampleFullDTO With {.SampleClass = "S"}}
        ' Escaped braces come out as literal braces with their backslashes removed.
        Assert.Equal("Request D (7) of S, kept {x}", New Substitutions().Substitute("Request {Request.Description} ({Request.ID}) of {Sample.SampleClass}, kept \{x\}", lContext))
    End Sub

    <Fact>
    Public Sub PropertyPathsSplitOnDotsOutsideQuotedNames()
        Dim lHelper As New SubstitutionEvaluatorHelper()
        ' A dot inside a quoted indexer name does not split the path.
        Assert.Equal({"Request", "InfoFields[""a.b""]", "Value"}, lHelper.GetSplittedPartsOfTemplate("Request.InfoFields[""a.b""].Value"))
        Assert.False(lHelper.IsTemplateContainsPropertyAccessOperator("[""a.b""]"))
        Assert.True(lHelper.IsTemplateContainsPropertyAccessOperator("Request.ID"))
    End Sub

    <Fact>
    Public Sub AStrayClosingBraceBeforeAnExpressionEndsTheScan()
        ' A closing brace before any opening one stops the scan, so the valid expression after it
        ' is lost too.
        Assert.Empty(New Substitutions().GetSubstitutions("a} b {Request.ID} c"))
    End Sub

    ''' <summary>Overloads of one name, a digit in the type name, and a function that fails.</summary>
    Public Class Calc2
        Implements RnD.Common.SubstitutionSyntax.ISubstitutable
        ''' <summary>
        ''' Counts calls to Fail so the test can check that it runs only once.
        ''' </summary>
        Public Calls As Integer
        Public Function Minus(a As Integer, b As Integer) As Integer
            Return a - b
        End Function
        ''' <summary>
        ''' A decimal overload of the same name, so the call must pick an overload.
        ''' </summary>
        Public Function Minus(a As Decimal, b As Decimal) As Decimal
            Return a - b
        End Function
        Public Function Fail() As Integer
            Calls += 1
            Throw New InvalidOperationException()
        End Function
    End Class

    <Fact>
    Public Sub VbFunctionsTakeTheirArgumentsInTemplateOrderAndRunOnceWhenTheyFail()
        Dim lCalc As New Calc2()
        Dim lContext As New SubstitutionEvaluationContext(Nothing)
        ' The template reaches this instance by its class name, digit included.
        lContext.Add(lCalc)
        ' The result 3 shows the arguments arrive in template order as 5 - 2.
        Assert.Equal("3", New Substitutions().Substitute("{VB:Calc2.Minus(5, 2)}", lContext))
        ' A throwing function gives an empty result, and the next assertion shows it is not
        ' retried.
        Assert.Equal("", New Substitutions().Substitute("{VB:Calc2.Fail()}", lContext))
        Assert.Equal(1, lCalc.Calls)
    End Sub

    <Fact>
    Public Sub SqlPlaceholderTextValuesGoIntoTheQueryAsParameters()
        Dim lGet = GetType(Substitutions).Assembly.GetType("RnD.SubstitutionSyntax.SubstitutionEvaluators.SQLSubstitutionEvaluator").GetMethod("GetParameterizedSql", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Dim lTemplate = "select NAME from T where ID = {Request.ID} and D like '%{Request.Description}%' and K = 'a'"
        Dim lNested = New Substitutions().GetSubstitutions(lTemplate)
        ' Values are set directly, so only the SQL building is exercised.
        lNested(0).Value = 7D
        lNested(1).Value = "O'Brien"
        Dim lParameters As New List(Of Object)
        ' The numeric value is written inline. The placeholder inside '%...%' turns the whole
        ' quoted literal into @p0, holding "%O'Brien%" with the quotes dropped. The literal 'a',
        ' which has no placeholder, is left as it is.
        Assert.Equal("select NAME from T where ID = 7 and D like @p0 and K = 'a'", lGet.Invoke(Nothing, New Object() {lTemplate, lNested, lParameters}))
        Assert.Equal(New Object() {"%O'Brien%"}, lParameters.ToArray())
    End Sub
End Class
