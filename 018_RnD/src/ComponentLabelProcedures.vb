' Converts API-side component label data: label options are copied field by field into a
' ComponentLabelOptionsDTO without any language value, label tokens are rebuilt as new LabelToken
' objects, and a ComponentLabel is created from tokens, text, HTML and language.
Imports RnD.API.Procedures
Imports RnD.Model

Friend Class ComponentLabelProcedures
  Inherits Procedure
  Implements IComponentLabelProcedures

  Public Sub New(aBusinessFactorySession As BusinessLayer.EF.Factory.BusinessObjectFactory)
    MyBase.New(aBusinessFactorySession)
  End Sub

  ''' <summary>
  ''' Throws ArgumentNullException for a null source; note that FunctionFormatType on the source
  ''' maps to FunctionFormat on the DTO.
  ''' </summary>
  Public Function MapWithoutLanguage(aSource As Belmebex.IComponentLabelOptions) As BusinessLayer.Interfaces.Belmebex.Model.ComponentLabelOptionsDTO

    Dim lResult As New BusinessLayer.Interfaces.Belmebex.Model.ComponentLabelOptionsDTO

    If aSource Is Nothing Then Throw New ArgumentNullException(NameOf(aSource))

    lResult.Regulation = aSource.Regulation
    lResult.PercentRule = aSource.PercentRule
    lResult.ShowAllergens = aSource.ShowAllergens
    lResult.ShowSubComponents = aSource.ShowSubComponents
    lResult.ShowGroupContents = aSource.ShowGroupContents
    lResult.HighlightAllergens = aSource.HighlightAllergens
    lResult.UseContainsStatement = aSource.UseContainsStatement
    lResult.ShowPercentageBetweenBrackets = aSource.ShowPercentageBetweenBrackets
    lResult.UseDot = aSource.UseDot
    lResult.NumberOfDecimalsInLabel = aSource.NumberOfDecimalsInLabel
    lResult.IncludeCrossContaminants = aSource.IncludeCrossContaminants
    lResult.FunctionFormat = aSource.FunctionFormatType

    Return lResult
  End Function

  ''' <summary>
  ''' Returns a new list of new LabelToken instances built from Value, Style and Type, so later
  ''' changes to the input list do not alter the result; a null list throws ArgumentNullException.
  ''' </summary>
  Public Function Map(aTokens As List(Of Belmebex.ILabelToken)) As List(Of Belmebex.ILabelToken)
    If aTokens Is Nothing Then Throw New ArgumentNullException(NameOf(aTokens))

    Dim lResult As New List(Of Belmebex.ILabelToken)

    For Each lToken In aTokens
      lResult.Add(New Belmebex.LabelToken(lToken.Value, lToken.Style, lToken.Type))
    Next

    Return lResult
  End Function

  Public Function CreateNewLabel(aTokens As List(Of Belmebex.ILabelToken), aText As String, aHtml As String, aLanguage As String) As Belmebex.IComponentLabel _
    Implements IComponentLabelProcedures.CreateNewLabel
    ' Arguments are passed straight to the ComponentLabel constructor without any checks here.
    Return New Belmebex.ComponentLabel(aTokens, aText, aHtml, aLanguage)
  End Function

End Class
