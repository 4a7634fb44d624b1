' Builds the code for a child sample element from the parent and child sample headers. Generate
' first asks the custom function for a mask using both parent and child, mapped to full DTOs. If
' that fails, DefaultGeneration retries with the parent alone. As a last step, it builds a pattern
' from the parent's code and passes it to the base generator.
Imports AutoMapper
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.Security

Namespace Request
    Public Class SampleChildElementCodeGenerator
        Inherits UniqueCodeGenerator

        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
            MyBase.mPatternForCodeMask = SUBSAMPLE_PATTERN
        End Sub

        Public Overloads Function Generate(aParentContext As SampleHeaderDTO, aParentRndvSt As SampleTypeRecord, aChildContext As SampleHeaderDTO, aChildRndvSt As SampleTypeRecord, Optional aReferenceDate As DateTimeOffset? = Nothing) As String
            ' The parent type's SC_SC_UC is used when it has any non-blank text; otherwise the
            ' child type's SC_UC is used.
            Dim lCustomFunction As String = If(String.IsNullOrWhiteSpace(aParentRndvSt.SC_SC_UC), aChildRndvSt.SC_UC, aParentRndvSt.SC_SC_UC)
            Dim lCodeMask As String = Nothing
            If TryGetCodeMask(Of ISample, ISample)(lCustomFunction, Mapper.Map(Of SampleHeaderDTO, SampleFullDTO)(aParentContext), Mapper.Map(Of SampleHeaderDTO, SampleFullDTO)(aChildContext), lCodeMask, aReferenceDate) Then
                Return lCodeMask
            Else
                ' The same custom function and the current lCodeMask value are passed on to the
                ' parent-only attempt.
                Return DefaultGeneration(lCustomFunction, aParentContext, lCodeMask, aReferenceDate)
            End If
        End Function

        Private Function DefaultGeneration(aCustomFunction As String, aParentContext As SampleHeaderDTO, lCodeMask As String, Optional aReferenceDate As DateTimeOffset? = Nothing) As String
            If TryGetCodeMask(Of ISample)(aCustomFunction, Mapper.Map(Of SampleHeaderDTO, SampleFullDTO)(aParentContext), lCodeMask, aReferenceDate) Then
                Return lCodeMask
            Else
                ' Default code mask for a child element is Parent code plus "-" plus a progressive number
                Dim lPattern As String = aParentContext.CodeMask & "-{[Rq]Seq1}"
                ' The SubSample type description is passed with the pattern, so the base generator
                ' works on a sub-sample object type.
                Return MyBase.Generate(aParentContext, lPattern, aReferenceDate, ObjectType.SubSample.GetDescription())
            End If
        End Function
    End Class
End Namespace
