' Chooses and formats the code masks that name new samples, either standalone or as children of a
' request. GetCodeMaskForSample and GetCodeMaskForSampleInRequest read the client time-zone clock
' once and branch on whether the first sample was already checked. Once it has been, the caller's
' CodeMaskType selects a single generator call. Before that, the _FirstSample helpers try
' generators in a fixed order while a non-blank SC_UC is present. Any unsuccessful result is
' replaced by Generate_DefaultCodeMask. For bulk request copies, GetCounterIncreasedRequestChild
' reserves counter values from the generator on the first sample and then increments locally, and
' GetNewDescriptionWithCounter writes that counter into the mask placeholder.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Model.EF
Imports System.Data.Entity.Migrations
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.BusinessLayer.EF.Request
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.MultiTimezone.NodaTime

Namespace Sample
Partial Public Class Sample
    Inherits BusinessObject
    Implements ISample

#Region "Methods"


    ''' <summary>
    ''' Format the Code Mask with counter
    ''' </summary>
    ''' <param name="lCounter"></param>
    ''' <param name="lNewDescr"></param>
    ''' <param name="sequencetype"></param>
    ''' <param name="aRequestChildElementCodeGenerator"></param>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Globalization", "CA1305:SpecifyIFormatProvider", MessageId:="System.String.Format(System.String,System.Object,System.Object)")>
    Private Function GetNewDescriptionWithCounter(ByRef lCounter As Decimal, lNewDescr As String, sequencetype As String, aRequestChildElementCodeGenerator As RequestChildElementCodeGenerator) As String
        ' The "000" format pads to at least three digits, so a counter of 7 becomes "007" while
        ' 1234 stays "1234".
        Dim lCounterStr As String = lCounter.ToString("000", CustomConstants.Culture)
        ' Doubled braces in String.Format yield literal braces, so a sequencetype of SEQ produces
        ' the placeholder "{SEQ}".
        Dim pattern As String = String.Format("{{{0}}}", sequencetype)
        ' Replace substitutes every occurrence of the placeholder; if it is absent, the
        ' description comes back unchanged. lCounter is only read here despite being passed ByRef.
        lNewDescr = lNewDescr.Replace(pattern, lCounterStr)
        ' Validation runs after substitution, so it checks the final text rather than the raw
        ' mask.
        aRequestChildElementCodeGenerator.ValidateCodeMask(lNewDescr)
        Return lNewDescr
    End Function


    ''' <summary>
    '''     Return the new value for counter
    ''' </summary>
    ''' <param name="aNumberOfCopies"></param>
    ''' <param name="lRequestChildElementCodeGenerator"></param>
    ''' <param name="lCounter"></param>
    ''' <param name="lWasFirstSampleChecked"></param>
    ''' <param name="lRequestHeader"></param>
    ''' <param name="sequencetype"></param>
    Private Function GetCounterIncreasedRequestChild(aNumberOfCopies As Decimal, lRequestChildElementCodeGenerator As RequestChildElementCodeGenerator, lCounter As Decimal, lWasFirstSampleChecked As Boolean, lRequestHeader As RequestFullDTO, sequencetype As String) As Decimal
        ' For the first sample, the generator reserves counter values for the whole batch from the
        ' request's ShortDescription, the sequence type, the "rq" tag and the number of copies.
        ' Later samples add one to the value passed in. Because lCounter is ByVal, the caller must
        ' pass back the returned value each time: if the generator returns 10, the following calls
        ' give 11, 12 and so on.
        If Not lWasFirstSampleChecked Then
            lCounter = lRequestChildElementCodeGenerator.GetNextValAndSetSequenceCounterForBulkInsert(lRequestHeader.ShortDescription, sequencetype, "rq", aNumberOfCopies)
        Else
            lCounter += 1
        End If
        Return lCounter
    End Function

    ''' <summary>
    ''' Returns the currently selected code mask
    ''' </summary>
    ''' <param name="lSampleCodeGenerator"></param>
    ''' <param name="lOriginalSampleType"></param>
    ''' <param name="lWasFirstSampleChecked"></param>
    ''' <param name="lCodeMaskType"></param>
    ''' <param name="lSampleFull"></param>
    Private Function GetCodeMaskForSample(lSampleCodeGenerator As SampleCodeGenerator, lOriginalSampleType As RndvSt, lWasFirstSampleChecked As Boolean, lCodeMaskType As CodeMaskType, lSampleFull As SampleFullDTO) As CodeMaskDetails
        Dim lSampleCodeMaskDetails As CodeMaskDetails
        ' The clock is read once so that every generator call in this method uses the same
        ' reference time.
        Dim lCurrentTime As DateTimeOffset = TimeZone.ClientTimeZoneNow()

        ' After the first sample, the mask type chosen earlier decides which generator runs.
        ' ChildBaseCodeMask has no case here, so it goes to the default mask.
        If lWasFirstSampleChecked Then
            Select Case lCodeMaskType
                Case CodeMaskType.BaseCodeMask
                    lSampleCodeMaskDetails = lSampleCodeGenerator.TryGenerate_BaseCodeMask(lSampleFull, lOriginalSampleType, lCurrentTime)
                Case CodeMaskType.BaseCustomCodeMask
                    lSampleCodeMaskDetails = lSampleCodeGenerator.TryGenerate_BaseCustomCodeMask(lSampleFull, lOriginalSampleType, lCurrentTime)
                Case Else
                    lSampleCodeMaskDetails = lSampleCodeGenerator.Generate_DefaultCodeMask(lSampleFull, lOriginalSampleType, lCurrentTime)
            End Select
        Else
            ' For the first sample, no mask type is chosen yet, so the helper probes the
            ' generators in order.
            lSampleCodeMaskDetails = GetSampleCodeMaskProperties_FirstSample(lSampleCodeGenerator, lOriginalSampleType, lSampleFull, lCurrentTime)
        End If

        ' Any failed attempt falls back to the default mask, so the caller gets a result from
        ' every branch.
        If Not lSampleCodeMaskDetails.codeMaskSucceded Then
            lSampleCodeMaskDetails = lSampleCodeGenerator.Generate_DefaultCodeMask(lSampleFull, lOriginalSampleType, lCurrentTime)
        End If

        Return lSampleCodeMaskDetails
    End Function

    ''' <summary>
    ''' Returns the currently selected code mask for the Sample Header
    ''' </summary>
    ''' <param name="lRequestChildElementCodeGenerator"></param>
    ''' <param name="aParentContext"></param>
    ''' <param name="aRndvRt"></param>
    ''' <param name="aOriginalSampleType"></param>
    ''' <param name="aChildContext"></param>
    ''' <param name="lWasFirstSampleChecked"></param>
    ''' <param name="lCodeMaskType"></param>
    Private Function GetCodeMaskForSampleInRequest(lRequestChildElementCodeGenerator As RequestChildElementCodeGenerator, aParentContext As RequestHeaderDTO, aRndvRt As RndvRt, aOriginalSampleType As RndvSt, aChildContext As SampleHeaderDTO, lWasFirstSampleChecked As Boolean, lCodeMaskType As CodeMaskType) As CodeMaskDetails
        ' One timestamp is shared by all generator calls below and is passed on as the reference
        ' date for the first-sample probe.
        Dim lCurrentTime As DateTimeOffset = TimeZone.ClientTimeZoneNow()
        Dim lCodeMaskDetails As CodeMaskDetails
        If lWasFirstSampleChecked Then
            Select Case lCodeMaskType

                ' Unlike the standalone-sample path, request children also support the child base
                ' mask.
                Case CodeMaskType.ChildBaseCodeMask
                    lCodeMaskDetails = lRequestChildElementCodeGenerator.TryGenerate_CodeMaskRequestSampleChild(aParentContext, aRndvRt, aOriginalSampleType, aChildContext, lCurrentTime)
                Case CodeMaskType.BaseCodeMask
                    lCodeMaskDetails = lRequestChildElementCodeGenerator.TryGenerate_CodeMaskRequest_BaseCodeMask(aParentContext, aRndvRt, aOriginalSampleType, aChildContext, lCurrentTime)
                Case CodeMaskType.BaseCustomCodeMask
                    lCodeMaskDetails = lRequestChildElementCodeGenerator.TryGenerate_CodeMaskRequest_BaseCustomCodeMask(aParentContext, aRndvRt, aOriginalSampleType, aChildContext, lCurrentTime)
                Case Else
                    lCodeMaskDetails = lRequestChildElementCodeGenerator.Generate_DefaultCodeMask(aParentContext, aChildContext, lCurrentTime)
            End Select
        Else
            ' lCurrentTime becomes the helper's aReferenceDate, so both paths stamp masks with the
            ' same clock reading.
            lCodeMaskDetails = GetRequestSampleCodeMaskProperties_FirstSample(lRequestChildElementCodeGenerator, aParentContext, aRndvRt, aOriginalSampleType, aChildContext, lWasFirstSampleChecked, lCodeMaskType, lCurrentTime)
        End If

        ' Same fallback as the standalone path: an unsuccessful mask is swapped for the request
        ' default.
        If Not lCodeMaskDetails.codeMaskSucceded Then
            lCodeMaskDetails = lRequestChildElementCodeGenerator.Generate_DefaultCodeMask(aParentContext, aChildContext, lCurrentTime)
        End If

        Return lCodeMaskDetails
    End Function

    ''' <summary>
    ''' Returns the currently selected code mask for the first Sample
    ''' </summary>
    ''' <param name="lSampleCodeGenerator"></param>
    ''' <param name="lOriginalSampleType"></param>
    ''' <param name="lCurrentTime"></param>
    ''' <param name="lSampleFull"></param>
    Private Function GetSampleCodeMaskProperties_FirstSample(lSampleCodeGenerator As SampleCodeGenerator, lOriginalSampleType As RndvSt, lSampleFull As SampleFullDTO, lCurrentTime As DateTimeOffset) As CodeMaskDetails
        Dim lSampleCodeMaskDetails As CodeMaskDetails

        ' Together the two checks require SC_UC to hold at least one non-whitespace character; a
        ' blank value skips straight to the default mask.
        If Not String.IsNullOrEmpty(lOriginalSampleType.SC_UC) AndAlso Not String.IsNullOrWhiteSpace(lOriginalSampleType.SC_UC) Then
            ' Order matters: the base mask wins if it succeeds, and the custom mask is tried only
            ' when it fails.
            lSampleCodeMaskDetails = lSampleCodeGenerator.TryGenerate_BaseCodeMask(lSampleFull, lOriginalSampleType, lCurrentTime)
            If lSampleCodeMaskDetails.codeMaskSucceded Then Return lSampleCodeMaskDetails

            lSampleCodeMaskDetails = lSampleCodeGenerator.TryGenerate_BaseCustomCodeMask(lSampleFull, lOriginalSampleType, lCurrentTime)
            If lSampleCodeMaskDetails.codeMaskSucceded Then Return lSampleCodeMaskDetails
        End If

        ' This is reached when SC_UC is blank or when both tries fail.
        lSampleCodeMaskDetails = lSampleCodeGenerator.Generate_DefaultCodeMask(lSampleFull, lOriginalSampleType, lCurrentTime)
        Return lSampleCodeMaskDetails

    End Function

    ''' <summary>
    ''' Returns the currently selected code mask for first Sample child
    ''' </summary>
    ''' <param name="lRequestChildElementCodeGenerator"></param>
    ''' <param name="aParentContext"></param>
    ''' <param name="aRndvRt"></param>
    ''' <param name="aOriginalSampleType"></param>
    ''' <param name="aChildContext"></param>
    ''' <param name="lWasFirstSampleChecked"></param>
    ''' <param name="lCodeMaskType"></param>
    ''' <param name="aReferenceDate"></param>
    Private Function GetRequestSampleCodeMaskProperties_FirstSample(lRequestChildElementCodeGenerator As RequestChildElementCodeGenerator, aParentContext As RequestHeaderDTO,
                                                                    aRndvRt As RndvRt, aOriginalSampleType As RndvSt, aChildContext As SampleHeaderDTO, lWasFirstSampleChecked As Boolean,
                                                                    lCodeMaskType As CodeMaskType, Optional aReferenceDate As DateTimeOffset? = Nothing) As CodeMaskDetails
        Dim lSampleCodeMaskDetails As CodeMaskDetails

        ' Either the request type's or the sample type's SC_UC being non-blank enables the three
        ' tries. For example, a blank request-type code with a filled sample-type code still
        ' enters the block.
        If (Not String.IsNullOrEmpty(aRndvRt.SC_UC) AndAlso Not String.IsNullOrWhiteSpace(aRndvRt.SC_UC)) _
        OrElse (Not String.IsNullOrEmpty(aOriginalSampleType.SC_UC) AndAlso Not String.IsNullOrWhiteSpace(aOriginalSampleType.SC_UC)) Then

            ' Tries run in the order child mask, base mask, then custom mask, and the first
            ' success is returned.
            lSampleCodeMaskDetails = lRequestChildElementCodeGenerator.TryGenerate_CodeMaskRequestSampleChild(aParentContext, aRndvRt, aOriginalSampleType, aChildContext, aReferenceDate)
            If lSampleCodeMaskDetails.codeMaskSucceded Then Return lSampleCodeMaskDetails

            lSampleCodeMaskDetails = lRequestChildElementCodeGenerator.TryGenerate_CodeMaskRequest_BaseCodeMask(aParentContext, aRndvRt, aOriginalSampleType, aChildContext, aReferenceDate)
            If lSampleCodeMaskDetails.codeMaskSucceded Then Return lSampleCodeMaskDetails
            lSampleCodeMaskDetails = lRequestChildElementCodeGenerator.TryGenerate_CodeMaskRequest_BaseCustomCodeMask(aParentContext, aRndvRt, aOriginalSampleType, aChildContext, aReferenceDate)
            If lSampleCodeMaskDetails.codeMaskSucceded Then Return lSampleCodeMaskDetails
        End If

        ' aReferenceDate is Nothing when the optional argument is omitted, though callers in this
        ' class always supply the current time.
        lSampleCodeMaskDetails = lRequestChildElementCodeGenerator.Generate_DefaultCodeMask(aParentContext, aChildContext, aReferenceDate)
        Return lSampleCodeMaskDetails

    End Function

#End Region

End Class
End Namespace
