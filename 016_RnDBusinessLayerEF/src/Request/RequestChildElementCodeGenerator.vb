' Builds unique codes for a sample or request created under a parent request. Each path picks a
' code mask, maps the header DTOs to full DTOs with the static AutoMapper mapper, and asks the
' inherited mask helpers to evaluate it. When evaluation fails, DefaultGeneration first retries
' with the parent alone and then uses a mask built from the parent's ShortDescription. The
' TryGenerate_ methods return CodeMaskDetails rather than a string, so the caller decides how to
' use the result.
Imports AutoMapper
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Request
Imports RnD.BusinessLayer.EF.Sample
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model
Imports RnD.Model.EF

Namespace Request
    Public Class RequestChildElementCodeGenerator
        Inherits UniqueCodeGenerator

        ''' <summary>
        ''' Declared Friend, so only code in the same assembly can create the generator, and the
        ''' session is passed on to the base class.
        ''' </summary>
        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Public Overloads Function Generate(ByVal aParentContext As RequestHeaderDTO, ByVal aRndvRt As RequestTemplateRecord, ByVal aChildContext As SampleHeaderDTO, ByVal aRndvSt As SampleTypeRecord, Optional ByVal aReferenceDate As DateTimeOffset? = Nothing) As String
            ' The request template's mask wins unless it is null, empty or whitespace. For
            ' example, a template SC_UC of " " makes the sample type's SC_UC the mask.
            Dim codeMask As String = If(String.IsNullOrWhiteSpace(aRndvRt.SC_UC), aRndvSt.SC_UC, aRndvRt.SC_UC)
            Dim lCodeMask As String = Nothing

            ' The helper fills lCodeMask only when it reports success, so the value is returned
            ' only on that branch.
            If TryGetCodeMask(Of IRequest, ISample)(codeMask, Mapper.Map(Of RequestHeaderDTO, RequestFullDTO)(aParentContext), Mapper.Map(Of SampleHeaderDTO, SampleFullDTO)(aChildContext), lCodeMask, aReferenceDate) Then
                Return lCodeMask
            Else
                Return DefaultGeneration(codeMask, aParentContext, lCodeMask, aReferenceDate)
            End If
        End Function

        Public Function Generate_DefaultCodeMask(ByVal aParentContext As RequestHeaderDTO, ByVal aChildContext As SampleHeaderDTO, Optional ByVal aReferenceDate As DateTimeOffset? = Nothing) As CodeMaskDetails
            ' The mask is the parent's short description plus a fixed sequence token. For example,
            ' "RQ01" gives "RQ01-{[Rq]Seq1}". The child context and reference date play no part in
            ' the result.
            Dim codeMask As String = String.Concat(aParentContext.ShortDescription, "-{[Rq]Seq1}")
            Dim lCodeMaskDetails = New CodeMaskDetails With {
                .codeMask = codeMask,
                .codeMaskSucceded = True,
                .codeMaskType = EF.Common.CodeMaskType.DefaultCodemask,
                .logHistory = True
            }

            Return lCodeMaskDetails
        End Function

        Public Function TryGenerate_CodeMaskRequestSampleChild(ByVal aParentContext As RequestHeaderDTO, aRndvRt As RequestTemplateRecord, ByVal aOriginalSampleType As SampleTypeRecord, ByVal aChildContext As SampleHeaderDTO, Optional ByVal aReferenceDate As DateTimeOffset? = Nothing) As CodeMaskDetails
            Dim codeMask As String = If(String.IsNullOrWhiteSpace(aRndvRt.SC_UC), aOriginalSampleType.SC_UC, aRndvRt.SC_UC)
            ' The mask is evaluated against both parent and child, and the helper's success or
            ' failure is returned to the caller inside CodeMaskDetails.
            Dim lCodeMaskDetails As CodeMaskDetails = TryGetCodeMask_child(Of IRequest, ISample)(codeMask, Mapper.Map(Of RequestHeaderDTO, RequestFullDTO)(aParentContext), Mapper.Map(Of SampleHeaderDTO, SampleFullDTO)(aChildContext), aReferenceDate)

            Return lCodeMaskDetails
        End Function

        Public Function TryGenerate_CodeMaskRequest_BaseCodeMask(ByVal aParentContext As RequestHeaderDTO, aRndvRt As RequestTemplateRecord, ByVal aOriginalSampleType As SampleTypeRecord, ByVal aChildContext As SampleHeaderDTO, Optional ByVal aReferenceDate As DateTimeOffset? = Nothing) As CodeMaskDetails
            Dim codeMask As String = If(String.IsNullOrWhiteSpace(aRndvRt.SC_UC), aOriginalSampleType.SC_UC, aRndvRt.SC_UC)
            ' Only the parent request is evaluated here, so the child and the sample type affect
            ' only which mask text is chosen.
            Dim lCodeMaskDetails As CodeMaskDetails = TryGet_BaseCodeMask(Of IRequest)(codeMask, Mapper.Map(Of RequestHeaderDTO, RequestFullDTO)(aParentContext), aReferenceDate)

            Return lCodeMaskDetails
        End Function


        Public Function TryGenerate_CodeMaskRequest_BaseCustomCodeMask(ByVal aParentContext As RequestHeaderDTO, aRndvRt As RequestTemplateRecord, ByVal aOriginalSampleType As SampleTypeRecord, ByVal aChildContext As SampleHeaderDTO, Optional ByVal aReferenceDate As DateTimeOffset? = Nothing) As CodeMaskDetails
            Dim codeMask As String = If(String.IsNullOrWhiteSpace(aRndvRt.SC_UC), aOriginalSampleType.SC_UC, aRndvRt.SC_UC)
            ' Same inputs as the base variant, but evaluation goes through the custom-mask helper.
            Dim lCodeMaskDetails As CodeMaskDetails = TryGet_BaseCustomCodeMask(Of IRequest)(codeMask, Mapper.Map(Of RequestHeaderDTO, RequestFullDTO)(aParentContext), aReferenceDate)

            Return lCodeMaskDetails
        End Function

        ''' <summary>
        ''' This overload handles a request created under another request. The custom function text
        ''' is the mask, and it defaults to an empty string when omitted.
        ''' </summary>
        Public Overloads Function Generate(ByVal aParentContext As RequestHeaderDTO, ByVal aChildContext As RequestHeaderDTO,
                                  Optional ByVal aReferenceDate As DateTimeOffset? = Nothing,
                                  Optional ByVal aCustomFunction As String = "") As String
            Dim lCodeMask As String = Nothing

            If TryGetCodeMask(Of IRequest, IRequest)(aCustomFunction, Mapper.Map(Of RequestHeaderDTO, RequestFullDTO)(aParentContext), Mapper.Map(Of RequestHeaderDTO, RequestFullDTO)(aChildContext), lCodeMask, aReferenceDate) Then
                Return lCodeMask
            Else
                Return DefaultGeneration(aCustomFunction, aParentContext, lCodeMask, aReferenceDate)
            End If
        End Function

        ''' <summary>
        ''' lCodeMask arrives ByVal, so only this method's copy is filled and returned.
        ''' </summary>
        Private Function DefaultGeneration(ByVal aCustomFunction As String, ByVal aParentContext As RequestHeaderDTO, ByVal lCodeMask As String, Optional ByVal aReferenceDate As DateTimeOffset? = Nothing) As String
            If TryGetCodeMask(Of IRequest)(aCustomFunction, Mapper.Map(Of RequestHeaderDTO, RequestFullDTO)(aParentContext), lCodeMask, aReferenceDate) Then
                Return lCodeMask
            End If

            ' This is the last fallback. The base Generate gets the parent, this mask and the
            ' request object type's description, and no further fallback follows.
            Dim codeMask As String = String.Concat(aParentContext.ShortDescription, "-{[Rq]Seq1}")
            Return MyBase.Generate(aParentContext, codeMask, aReferenceDate, ObjectType.Request.GetDescription())
        End Function
    End Class
End Namespace
