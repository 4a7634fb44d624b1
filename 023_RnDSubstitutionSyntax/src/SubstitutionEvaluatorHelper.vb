Imports PostSharp.Aspects
Imports RnD.Aspects

Public Class SubstitutionEvaluatorHelper
    ''' <summary>
    ''' Split templates into List properties part
    ''' </summary>
    ''' <param name="aTemplate">the template to split</param>
    ''' <returns>aTemplate splitted by .</returns>
    ''' <remarks>member of the class to permit alternative split implementations</remarks>
    <Log()>
    Public Function GetSplittedPartsOfTemplate(aTemplate As String) As List(Of String) 'wrong .split('.') (empty items if multiple . are adjacent, doesn't handle like \. )
        ' Splits on "." and then rejoins parts that open a bracketed quoted name (["...) until a
        ' part containing "] is reached. Example: T.["a.b"].C gives T, ["a.b"], C.
        Dim lTemplateParts As List(Of String) = aTemplate.Split("."c).ToList()
        Dim lColumnToEvaluate As New List(Of String)()
        Dim i As Integer = 0
        For lIndex = 0 To lTemplateParts.Count - 1
            lColumnToEvaluate.Add(lTemplateParts(lIndex))

            ' The bounds test guarantees there is a following part to append. An unclosed ["
            ' absorbs every remaining part.
            If (lTemplateParts(lIndex).Contains("[""") AndAlso Not lTemplateParts(lIndex).Contains("""]") AndAlso lIndex < lTemplateParts.Count - 1) Then
                Do
                    'activating communication with columns when object contains in their names dots
                    lIndex += 1
                    lColumnToEvaluate(i) &= "." & lTemplateParts(lIndex)
                Loop While Not lTemplateParts(lIndex).Contains("""]") AndAlso lIndex < lTemplateParts.Count - 1
            End If
            ' i indexes the output list, which can lag lIndex because joined parts advance lIndex
            ' inside the loop.
            i += 1
        Next
    'pg.html.it/articolo/La-grammatica-delle-regole-di-scoperta-delle-conoscenze/?pagenum=0 only if a grammar is really required...
        Return lColumnToEvaluate
    End Function
    ''' <summary>
    ''' Check if a template string contains a property access expression (TABLE.COLUMN).
    ''' </summary>
    ''' <param name="aTemplate">the template string to check</param>
    ''' <returns>true if template contain property</returns>
    ''' <remarks></remarks>
    <Log()>
    Public Function IsTemplateContainsPropertyAccessOperator(aTemplate As String) As Boolean
        ' A dot only inside a bracketed quoted name does not count. ["a.b"] yields one part and
        ' returns False.
        return  GetSplittedPartsOfTemplate(aTemplate).Count > 1 
    End Function
End Class
