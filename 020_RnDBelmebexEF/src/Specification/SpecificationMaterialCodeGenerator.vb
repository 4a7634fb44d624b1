' Produces a code for a specification. It first asks the inherited TryGetCodeMask for a value
' configured under a fixed generator key. If none is available, it falls back to the base
' generator with a built-in mask.
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.Model.EF

Namespace Specification
Public Class SpecificationMaterialCodeGenerator
    Inherits UniqueCodeGenerator

#Region "Fields"

#End Region 'Fields

#Region "Constructors"

    ''' <summary>
    ''' Internal constructor to foster API use
    ''' </summary>
    ''' <param name="aSession"></param>
    ''' 

#If PostSharp25 = 0 Then
    <Log(AttributeExclude:=True)>
    Friend Sub New(aSession As ISession(Of RnDConnection))
#Else
    Friend Sub New(aSession As ISession(Of RnDConnection))
#End If
        MyBase.New(aSession)
    End Sub

#End Region 'Constructors

#Region "Methods"

    ''' <summary>
    ''' Fallback mask handed to the base Generate only when no configured value is found.
    ''' </summary>
    Const UNIQUE_CODE_MASK As String = "SP{YYYY}{MM}{DD}-{DayCounter}"
    ''' <summary>
    ''' Key passed to TryGetCodeMask to pick out the configured generator for specification
    ''' material.
    ''' </summary>
    Const MATERIAL_VALUE_GENERATOR_CF = "SpecificationMaterialValueGenerator"

    Public Function Generate(aContext As SpecificationFullDTO, Optional aReferenceDate As DateTimeOffset? = Nothing) As String

        Dim lCodeMask As String = Nothing
        ' On success the string written into lCodeMask is returned directly as the generated code,
        ' not passed back through the base generator.
        If TryGetCodeMask(Of Global.RnD.Model.ISpecification)(MATERIAL_VALUE_GENERATOR_CF, aContext, lCodeMask, aReferenceDate) Then
            Return lCodeMask
        Else
            ' The last argument is passed as Nothing, and the optional reference date is forwarded
            ' unchanged.
            Return MyBase.Generate(aContext, UNIQUE_CODE_MASK, aReferenceDate, Nothing)
        End If

    End Function

#End Region 'Methods


End Class
End Namespace
