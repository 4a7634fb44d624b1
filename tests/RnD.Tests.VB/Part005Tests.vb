Imports Moq
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model
Imports RnD.SubstitutionSyntax
Imports Siemens.OpcenterLorriVioLibrary.Common.Extensions
Imports Siemens.OpcenterLorriVioLibrary.Common.SubstitutionFunctions
Imports Xunit

Public Class Part005Tests

    ''' <summary>
    ''' The library's substitution functions, handed on as the scripting API hands them to the
    ''' evaluation context, are called by type and method name from a VB substitution, with the
    ''' context's sample as argument.
    ''' </summary>
    <Fact>
    Public Sub SubstitutionFunctionsAreCalledByTypeAndMethodName()
        ' The sample holds one group, Density, with one parameter, D20, valued 0.85. This is the
        ' data the printed text below must show.
        Dim lContext As New SubstitutionEvaluationContext(Nothing) With {.Sample = New SampleFullDTO With {.ParameterGroups = {
            New ParameterGroupFullDTO With {.ShortDescription = "Density", .Parameters = {New ParameterFullDTO With {.ShortDescription = "D20", .ValueF = 0.85}}}}}}
        ' Both arguments are Nothing, yet the functions are still returned. Adding each one to the
        ' context is what lets the substitution find Utilities.SamplePrintParameters by name.
        For Each lFunction In SubstitutionManager.GetSubstitutionFunctions(Nothing, Nothing)
            lContext.Add(lFunction)
        Next
        ' The outer brackets stay as literal text. The VB part becomes the group name, a ten-dash
        ' line, "D20: 0.85" and an empty line, each joined by Environment.NewLine.
        Assert.Equal(String.Join(Environment.NewLine, "[Density", "----------", "D20: 0.85", "", "]"),
                     New Substitutions().Substitute("[{VB:Utilities.SamplePrintParameters({Sample})}]", lContext))
    End Sub

    ''' <summary>
    ''' Wraps an entity in a mocked ICustomContext whose Entity returns it. Every other member keeps
    ''' Moq's default.
    ''' </summary>
    Private Shared Function ContextOf(aEntity As ICustomizationObject) As ICustomContext
        Dim lContext As New Mock(Of ICustomContext)
        lContext.SetupGet(Function(x) x.Entity).Returns(aEntity)
        Return lContext.Object
    End Function

    <Fact>
    Public Sub ObjectKeysNameTheGroupNodeAndStatusAndAreEmptyForOtherEntities()
        Dim lGroup As New Mock(Of IParameterGroup)
        lGroup.SetupGet(Function(x) x.Sample).Returns(5D)
        lGroup.SetupGet(Function(x) x.ParameterGroup).Returns(31D)
        lGroup.SetupGet(Function(x) x.ParameterGroupNode).Returns(2D)
        lGroup.SetupGet(Function(x) x.Status).Returns(4D)
        ' The key is four name=value pairs, sc, pg, pgnode and status, joined by "#". Decimal 5D
        ' prints as "5".
        Assert.Equal("sc=5#pg=31#pgnode=2#status=4", GetObjectKeyAsString(ContextOf(lGroup.Object)))
        ' An entity that is not a parameter group gives an empty string rather than an exception.
        Assert.Equal("", GetObjectKeyAsString(ContextOf(New Mock(Of ICustomizationObject)().Object)))
    End Sub

End Class
