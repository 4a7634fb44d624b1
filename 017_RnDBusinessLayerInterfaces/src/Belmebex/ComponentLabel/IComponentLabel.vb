' Declares a chainable label builder. Each Append, AppendNewLine, TrimStart and TrimEnd returns
' IComponentLabel, so calls can be strung together while they collect ILabelToken values of text,
' TokenStyle and a type string. Rendering is separate from building: ToString can take an
' ILabelTextGenerationStrategy whose Generate turns the token list into text.
' IComponentLabelGenerator builds a whole label from components, options and optional cross
' contaminants.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Namespace Belmebex.ComponentLabel
    ''' <summary>
    ''' Pairs a text value with a language string.
    ''' </summary>
    Public Interface ITokenTranslation
        Property Value As String
        Property Language As String
    End Interface


    Public Interface ILabelTextGenerationStrategy
        Function Generate(aTextTokens As List(Of ILabelToken)) As String
    End Interface

    Public Interface ILabelToken
        Property Value As String
        Property Style As TokenStyle
        Property Type As String
    End Interface

    Public Interface IComponentLabel

        Function Append(aString As String) As IComponentLabel
        Function Append(aToken As ILabelToken) As IComponentLabel
        Function AppendRange(aTokens As List(Of ILabelToken)) As IComponentLabel
        Function AppendNewLine(aString As String) As IComponentLabel
        Function AppendNewLine(aToken As ILabelToken) As IComponentLabel
        ''' <summary>
        ''' This parameterless overload adds a line break with no text or token.
        ''' </summary>
        Function AppendNewLine() As IComponentLabel

        Function TrimStart() As IComponentLabel
        Function TrimEnd() As IComponentLabel

        ''' <summary>
        ''' This overload hands text production to the strategy, which receives the token list.
        ''' </summary>
        Function ToString(aGenerationStrategy As ILabelTextGenerationStrategy) As String
        Function ToString() As String
        Function ToHtml() As String

        ReadOnly Property Tokens() As List(Of ILabelToken)
    End Interface

    Public Interface IComponentLabelGenerator
        ''' <summary>
        ''' aCrossContaminants defaults to Nothing.
        ''' </summary>
        Function GenerateLabel(aComponents As List(Of Belmebex.Model.ComponentFullDTO), aOptions As ComponentLabelOptionsDTO, Optional aCrossContaminants As List(Of CrossContaminantFullDTO) = Nothing) As IComponentLabel
    End Interface


End Namespace
