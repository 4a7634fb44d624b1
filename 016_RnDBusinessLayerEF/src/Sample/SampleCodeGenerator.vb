' Builds unique codes for samples from code masks. The context-based Generate tries the sample
' type's own mask (SC_UC) through the base class and falls back to the default mask of the Sample
' object type. The other context-based methods return CodeMaskDetails for the default, base or
' base custom mask. The context-free Generate expands the default mask directly from a reference
' date and then validates it.
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model
Imports RnD.Model.EF

Namespace Sample
    Public Class SampleCodeGenerator
        Inherits UniqueCodeGenerator

        ''' <summary>
        ''' Friend limits construction to this assembly; the session is handed straight to the base
        ''' generator.
        ''' </summary>
        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>The object type whose default unique code mask UNIQUE_CODE_MASK reads.</summary>
        Protected Overrides ReadOnly Property DefaultMaskFor As RnD.Common.Enums.ObjectType
            Get
                Return RnD.Common.Enums.ObjectType.Sample
            End Get
        End Property

        ''' <summary>
        ''' Code mask based on compound. Currently not used, therefore in cater for 
        ''' potential future change the base code mask is first tried and if that fails
        ''' the default.
        ''' </summary>
        Public Overloads Function Generate(ByVal aContext As SampleFullDTO, ByVal aRndvSt As SampleTypeRecord, Optional ByVal aReferenceDate As DateTimeOffset? = Nothing) As String

            Dim lCodeMask As String = Nothing

            ' The sample type's configured mask is tried first; only when that attempt fails is
            ' the default mask used.
            If TryGetCodeMask(Of ISample)(aRndvSt.SC_UC, aContext, lCodeMask, aReferenceDate) Then

                Return lCodeMask

            Else

                Return Generate(aContext, UNIQUE_CODE_MASK, aReferenceDate, Nothing)

            End If

        End Function
        Public Function Generate_DefaultCodeMask(ByVal aContext As SampleFullDTO, ByVal aRndvSt As SampleTypeRecord, Optional ByVal aReferenceDate As DateTimeOffset? = Nothing) As CodeMaskDetails

            ' Uses the non-audited generation path and always reports success as a default mask
            ' with history logging on, whatever the generated text is.
            Dim lCodeMask As String = GenerateWithoutAudit(aContext, UNIQUE_CODE_MASK, aReferenceDate, Nothing)
            Return New CodeMaskDetails With {.codeMaskSucceded = True, .codeMask = lCodeMask, .codeMaskType = CodeMaskType.DefaultCodemask, .logHistory = True}  'Hack for default code mask because its validated thru code mask patterns

        End Function
        Public Function TryGenerate_BaseCodeMask(ByVal aContext As SampleFullDTO, ByVal aRndvSt As SampleTypeRecord, Optional ByVal aReferenceDate As DateTimeOffset? = Nothing) As CodeMaskDetails

            Return TryGet_BaseCodeMask(Of ISample)(aRndvSt.SC_UC, aContext, aReferenceDate)

        End Function

        Public Function TryGenerate_BaseCustomCodeMask(ByVal aContext As SampleFullDTO, ByVal aRndvSt As SampleTypeRecord, Optional ByVal aReferenceDate As DateTimeOffset? = Nothing) As CodeMaskDetails

            Return TryGet_BaseCustomCodeMask(Of ISample)(aRndvSt.SC_UC, aContext, aReferenceDate)

        End Function

        Public Overloads Function Generate(Optional ByVal aReferenceDate As DateTimeOffset? = Nothing) As String

            ' A missing reference date becomes the client's current time, so date tokens in the
            ' mask always have a value.
            If Not aReferenceDate.HasValue Then aReferenceDate = TimeZone.ClientTimeZoneNow()

            Dim lCodeMask As New Text.StringBuilder(UNIQUE_CODE_MASK)

            ' Each PATTERN match is evaluated from its first group; StringBuilder.Replace swaps
            ' every occurrence of that exact token text at once.
            For Each lMatch As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(UNIQUE_CODE_MASK, PATTERN)

                lCodeMask.Replace(lMatch.Value, Evaluate(lMatch.Groups(1).Value, aReferenceDate.Value, Nothing, Nothing))

            Next

            Dim lResult As String = lCodeMask.ToString()

            ' Validation runs only after all tokens are substituted, so it checks the final code.
            ValidateCodeMask(lResult)

            Return lResult

        End Function

    End Class

End Namespace
