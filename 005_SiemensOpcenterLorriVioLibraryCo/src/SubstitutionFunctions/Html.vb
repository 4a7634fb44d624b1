' Builds HTML table rows from parameters or requests by evaluating one row template per item
' through the API's substitution syntax. The two public methods differ only in which
' SubstitutionContext property receives the current item. TableOfObject loads the standard
' substitution functions into a single context, turns the template's row markers into ordinary
' braces, evaluates each row and joins the results. DatabaseContext and Api must be set before
' either method is called: both go to the function loading, and Api also does the evaluation.
Imports RnD.Common.SubstitutionSyntax
Imports RnD.Model
Imports RnD.Model.SubstitutionSyntax
Imports RnD.Model.EF
Imports RnD.API


Namespace SubstitutionFunctions
    Public Class Html
        Implements ISubstitutable
        ''' <summary>
        ''' Row templates use these markers in place of braces, and TableOfObject swaps them back
        ''' before evaluation, so "#^#Pa:Operator#$#" becomes "{Pa:Operator}".
        ''' </summary>
        Public Const cRowTemplateSubstitutionOpeningTag As String = "#^#"
        Public Const cRowTemplateSubstitutionClosingTag As String = "#$#"
        Public Const cSubstitutionOpeningTag As String = "{"
        Public Const cSubstitutionClosingTag As String = "}"

        Public Property DatabaseContext As RnDConnection
        Public Property Api As IAPI

        '*************************************************************************************
        '*** This method can be invoked from syntax in localization property in test plan. ***
        '*************************************************************************************

        ''' <summary>
        ''' Returns html table of parameters
        ''' </summary>
        ''' <param name="aHtmlRowCellTemplate">Template of the cells of one row</param>
        ''' <param name="aParameters">Parameters</param>
        ''' <returns>String table</returns>
        ''' <example>{HTML->TableOfParameters({Pa:Actual value})}</example>
        ''' <example>{HTML->TableOfParameters({Pa:Operator} - {Pa:Shortdescription} - {Pa:Actual value})}</example>
        Public Function TableOfParameters(ByVal aHtmlRowCellTemplate As String, ByVal aParameters As IEnumerable(Of IParameter)) As String
            Return TableOfObject(aHtmlRowCellTemplate, aParameters, Sub(aParameter, aSubstitutionContext) aSubstitutionContext.Parameter = aParameter)
        End Function

        Public Function TableOfRequests(ByVal aHtmlRowCellTemplate As String, ByVal aRequests As IEnumerable(Of IRequest)) As String
            Return TableOfObject(aHtmlRowCellTemplate, aRequests, Sub(aRequest, aSubstitutionContext) aSubstitutionContext.Request = aRequest)
        End Function

        Private Function TableOfObject(Of T)(ByVal aHtmlRowCellTemplate As String, ByVal aObjects As IEnumerable(Of T), ByVal aSetObjectContextFunc As Action(Of T, SubstitutionContext)) As String

            ' This one context is reused for every row, so each item overwrites the previous
            ' item's value before its row is evaluated.
            Dim rowSubstitutionContext = New SubstitutionContext()

            SubstitutionManager.LoadSubstitutionFunctions(rowSubstitutionContext, Me.Api, Me.DatabaseContext)

            Dim htmlRowTemplate = aHtmlRowCellTemplate.Replace(cRowTemplateSubstitutionOpeningTag, cSubstitutionOpeningTag).Replace(cRowTemplateSubstitutionClosingTag, cSubstitutionClosingTag)

            ' Select is lazy, so rows are evaluated in order only when ToArray runs. The output
            ' holds just the <tr> elements with no enclosing <table>, and an empty collection
            ' yields an empty string.
            Dim rows = aObjects.Select(Function(aObject)
                                              aSetObjectContextFunc(aObject, rowSubstitutionContext)

                                              Dim customizedRow = Me.Api.EvaluateSubstitutionSyntax(htmlRowTemplate, rowSubstitutionContext)
                                              Return $"<tr>{customizedRow}</tr>"
                                          End Function)

            Return String.Join("", rows.ToArray())
        End Function
    End Class
End Namespace
