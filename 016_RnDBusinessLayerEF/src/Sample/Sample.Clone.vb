' Copies one stored sample, together with all of its dependent rows, into a given number of new
' samples, optionally attaching each copy to a parent request. The source sample and every child
' table are read once with no-tracking queries keyed by the source sample's SC value. A block of
' consecutive new IDs is then taken, and for each ID a display code is built from the sample's
' code mask or from the request's code mask. Cloned rows from all copies are gathered in lists and
' added to the context in one pass. Access-right rows are copied and saved through a second
' session before the main session saves everything else.
Imports System.Transactions
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Request
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace Sample
    Partial Public Class Sample
        Inherits Base.BusinessObject
        Implements ISample

        ''' <summary>
        ''' Returns one SampleFullDTO per copy, in ascending ID order, each carrying the new ID and
        ''' the generated code. Nothing is written to the database until the access-right session
        ''' saves and then the main session saves, both at the end. A Nothing aSample fails at the
        ''' first query, because aSample.Value is read on a Nullable with no value.
        ''' </summary>
        <Trace>
        Friend Function Clone(aSample As Decimal?, aNumberOfCopies As Decimal, Optional aParentRequest As Decimal? = Nothing) As List(Of SampleFullDTO)
            ' Filled inside the copy loop and returned unchanged after both saves succeed.
            Dim lResultList As New List(Of SampleFullDTO)
            ' Reset to an empty string at the top of every copy, so a code from one copy can never
            ' leak into the next.
            Dim lNewSCname As String

            ' Every read and write below, except the access rights, goes through this ReadWrite
            ' session. Both code generators are built on it, so the codes they produce are based
            ' on this session's view of the data.
            Using lSession As ISession(Of RnDConnection) = Factory.SessionFactoryLocator.Factory.Create(Session.ConnectionName, DatabaseAccessMode.ReadWrite, Session.TimeZoneId, TransactionScopeOption.RequiresNew, False, Nothing, Nothing, Nothing, False)
                ' Produces codes from the sample type's own code mask; this is used when no usable
                ' parent request is present.
                Dim lClonedEntityCodeGenerator As New SampleCodeGenerator(lSession)
                ' Produces codes for samples created inside a request. It also builds the audit
                ' entry for every copy, including copies made without a request.
                Dim lRequestCodeGenerator As New RequestChildElementCodeGenerator(lSession)

                ' FirstOrDefault yields Nothing for an unknown SC. The next query then fails when
                ' it reads lSourceSample.ST, so the source sample must exist before Clone is
                ' called.
                Dim lSourceSample As SampleSequenceRecord = (From lSample As SampleSequenceRecord In lSession.Context.RndvSc.AsNoTracking
                                                             Where lSample.SC = aSample.Value
                                                             ).FirstOrDefault

                ' Looks up the sample type record by both type and version, so the copies' code
                ' mask comes from the exact type version the source sample uses.
                Dim lSampleState As SampleTypeRecord = (From lSample As SampleTypeRecord In lSession.Context.RndvSt.AsNoTracking
                                                        Where lSample.ST = lSourceSample.ST AndAlso lSample.VERSION = lSourceSample.ST_VERSION
                                                        Select lSample).FirstOrDefault

                ' These child-table queries each filter on the SC column and run once, before the
                ' copy loop. Every copy reuses the same in-memory lists, so the database is not
                ' queried again per copy.
                Dim lScAuLangs As List(Of RndvScAuLang) = (From lScAuLang As RndvScAuLang In lSession.Context.RndvScAuLang.AsNoTracking
                                                           Where lScAuLang.SC = aSample.Value
                                                           Select lScAuLang).ToList
                Dim lScIcAus As List(Of RndvScIcAu) = (From lScIcAu As RndvScIcAu In lSession.Context.RndvScIcAu.AsNoTracking
                                                       Where lScIcAu.SC = aSample.Value
                                                       Select lScIcAu).ToList
                Dim lScIcAuLangs As List(Of RndvScIcAuLang) = (From lScIcAuLang As RndvScIcAuLang In lSession.Context.RndvScIcAuLang.AsNoTracking
                                                               Where lScIcAuLang.SC = aSample.Value
                                                               Select lScIcAuLang).ToList
                Dim lScIcLangs As List(Of RndvScIcLang) = (From lScIcLang As RndvScIcLang In lSession.Context.RndvScIcLang.AsNoTracking
                                                           Where lScIcLang.SC = aSample.Value
                                                           Select lScIcLang).ToList
                Dim lScIiLangs As List(Of RndvScIiLang) = (From lScIiLang As RndvScIiLang In lSession.Context.RndvScIiLang.AsNoTracking
                                                           Where lScIiLang.SC = aSample.Value
                                                           Select lScIiLang).ToList
                Dim lScIiSpreadSheets As List(Of RndvScIiSpreadSheet) = (From lScIiSpreadSheet As RndvScIiSpreadSheet In lSession.Context.RndvScIiSpreadSheet.AsNoTracking
                                                                         Where lScIiSpreadSheet.SC = aSample.Value
                                                                         Select lScIiSpreadSheet).ToList
                Dim lScIiSpreadSheetCells As List(Of RndvScIiSpreadSheetCell) = (From lScIiSpreadSheetCell As RndvScIiSpreadSheetCell In lSession.Context.RndvScIiSpreadSheetCell.AsNoTracking
                                                                                 Where lScIiSpreadSheetCell.SC = aSample.Value
                                                                                 Select lScIiSpreadSheetCell).ToList
                Dim lScMeAus As List(Of RndvScMeAu) = (From lScMeAu As RndvScMeAu In lSession.Context.RndvScMeAu.AsNoTracking
                                                       Where lScMeAu.SC = aSample.Value
                                                       Select lScMeAu).ToList
                Dim lScMeAuLangs As List(Of RndvScMeAuLang) = (From lScMeAuLang As RndvScMeAuLang In lSession.Context.RndvScMeAuLang.AsNoTracking
                                                               Where lScMeAuLang.SC = aSample.Value
                                                               Select lScMeAuLang).ToList
                Dim lScMeCells As List(Of RndvScMeCell) = (From lScMeCell As RndvScMeCell In lSession.Context.RndvScMeCell.AsNoTracking
                                                           Where lScMeCell.SC = aSample.Value
                                                           Select lScMeCell).ToList
                Dim lScMeCellInputs As List(Of RndvScMeCellInput) = (From lScMeCellInput As RndvScMeCellInput In lSession.Context.RndvScMeCellInput.AsNoTracking
                                                                     Where lScMeCellInput.SC = aSample.Value
                                                                     Select lScMeCellInput).ToList
                Dim lScMeCellLangs As List(Of RndvScMeCellLang) = (From lScMeCellLang As RndvScMeCellLang In lSession.Context.RndvScMeCellLang.AsNoTracking
                                                                   Where lScMeCellLang.SC = aSample.Value
                                                                   Select lScMeCellLang).ToList
                Dim lScMeCellLists As List(Of RndvScMeCellList) = (From lScMeCellList As RndvScMeCellList In lSession.Context.RndvScMeCellList.AsNoTracking
                                                                   Where lScMeCellList.SC = aSample.Value
                                                                   Select lScMeCellList).ToList
                Dim lScMeCellListLangs As List(Of RndvScMeCellListLang) = (From lScMeCellListLang As RndvScMeCellListLang In lSession.Context.RndvScMeCellListLang.AsNoTracking
                                                                           Where lScMeCellListLang.SC = aSample.Value
                                                                           Select lScMeCellListLang).ToList
                Dim lScMeCellListOutputs As List(Of RndvScMeCellListOutput) = (From lScMeCellListOutput As RndvScMeCellListOutput In lSession.Context.RndvScMeCellListOutput.AsNoTracking
                                                                               Where lScMeCellListOutput.SC = aSample.Value
                                                                               Select lScMeCellListOutput).ToList
                Dim lScMeCellOutputs As List(Of RndvScMeCellOutput) = (From lScMeCellOutput As RndvScMeCellOutput In lSession.Context.RndvScMeCellOutput.AsNoTracking
                                                                       Where lScMeCellOutput.SC = aSample.Value
                                                                       Select lScMeCellOutput).ToList
                Dim lScMeCellSpreadSheets As List(Of RndvScMeCellSpreadSheet) = (From lScMeCellSpreadSheet As RndvScMeCellSpreadSheet In lSession.Context.RndvScMeCellSpreadSheet.AsNoTracking
                                                                                 Where lScMeCellSpreadSheet.SC = aSample.Value
                                                                                 Select lScMeCellSpreadSheet).ToList
                Dim lScMeCellSpreadSheetCells As List(Of RndvScMeCellSpreadSheetCell) = (From lScMeCellSpreadSheetCell As RndvScMeCellSpreadSheetCell In lSession.Context.RndvScMeCellSpreadSheetCell.AsNoTracking
                                                                                         Where lScMeCellSpreadSheetCell.SC = aSample.Value
                                                                                         Select lScMeCellSpreadSheetCell).ToList
                Dim lScMeCellSpreadSheetCellOutputs As List(Of RndvScMeCellSpreadSheetCellOutput) = (From lScMeCellSpreadSheetCellOutput As RndvScMeCellSpreadSheetCellOutput In lSession.Context.RndvScMeCellSpreadSheetCellOutput.AsNoTracking
                                                                                                     Where lScMeCellSpreadSheetCellOutput.SC = aSample.Value
                                                                                                     Select lScMeCellSpreadSheetCellOutput).ToList
                Dim lScMeLangs As List(Of RndvScMeLang) = (From lScMeLang As RndvScMeLang In lSession.Context.RndvScMeLang.AsNoTracking
                                                           Where lScMeLang.SC = aSample.Value
                                                           Select lScMeLang).ToList
                Dim lScPas As List(Of RndvScPa) = (From lScPa As RndvScPa In lSession.Context.RndvScPa.AsNoTracking
                                                   Where lScPa.SC = aSample.Value
                                                   Select lScPa).ToList
                Dim lScPaAus As List(Of RndvScPaAu) = (From lScPaAu As RndvScPaAu In lSession.Context.RndvScPaAu.AsNoTracking
                                                       Where lScPaAu.SC = aSample.Value
                                                       Select lScPaAu).ToList
                Dim lScPaAuLangs As List(Of RndvScPaAuLang) = (From lScPaAuLang As RndvScPaAuLang In lSession.Context.RndvScPaAuLang.AsNoTracking
                                                               Where lScPaAuLang.SC = aSample.Value
                                                               Select lScPaAuLang).ToList
                Dim lScPaDcs As List(Of RndvScPaDc) = (From lScPaDc As RndvScPaDc In lSession.Context.RndvScPaDc.AsNoTracking
                                                       Where lScPaDc.SC = aSample.Value
                                                       Select lScPaDc).ToList
                Dim lScPaLangs As List(Of RndvScPaLang) = (From lScPaLang As RndvScPaLang In lSession.Context.RndvScPaLang.AsNoTracking
                                                           Where lScPaLang.SC = aSample.Value
                                                           Select lScPaLang).ToList
                Dim lScPaSpas As List(Of RndvScPaSpa) = (From lScPaSpa As RndvScPaSpa In lSession.Context.RndvScPaSpa.AsNoTracking
                                                         Where lScPaSpa.SC = aSample.Value
                                                         Select lScPaSpa).ToList
                Dim lScPaSpbs As List(Of RndvScPaSpb) = (From lScPaSpb As RndvScPaSpb In lSession.Context.RndvScPaSpb.AsNoTracking
                                                         Where lScPaSpb.SC = aSample.Value
                                                         Select lScPaSpb).ToList
                Dim lScPaSpcs As List(Of RndvScPaSpc) = (From lScPaSpc As RndvScPaSpc In lSession.Context.RndvScPaSpc.AsNoTracking
                                                         Where lScPaSpc.SC = aSample.Value
                                                         Select lScPaSpc).ToList
                Dim lScPgAus As List(Of RndvScPgAu) = (From lScPgAu As RndvScPgAu In lSession.Context.RndvScPgAu.AsNoTracking
                                                       Where lScPgAu.SC = aSample.Value
                                                       Select lScPgAu).ToList
                Dim lScPgAuLangs As List(Of RndvScPgAuLang) = (From lScPgAuLang As RndvScPgAuLang In lSession.Context.RndvScPgAuLang.AsNoTracking
                                                               Where lScPgAuLang.SC = aSample.Value
                                                               Select lScPgAuLang).ToList
                Dim lScPgLangs As List(Of RndvScPgLang) = (From lScPgLang As RndvScPgLang In lSession.Context.RndvScPgLang.AsNoTracking
                                                           Where lScPgLang.SC = aSample.Value
                                                           Select lScPgLang).ToList
                ' Rows linking this sample to other samples are re-keyed to each new sample ID,
                ' like every other child list.
                Dim lScScs As List(Of RndvScSc) = (From lScSc As RndvScSc In lSession.Context.RndvScSc.AsNoTracking
                                                   Where lScSc.SC = aSample.Value
                                                   Select lScSc).ToList
                ' The lists below collect cloned rows across all copies. With 3 copies and a
                ' source that has 4 RndvScPa rows, lNewScPas ends with 12 entries.
                Dim lScs As New List(Of SampleSequenceRecord)
                Dim lScAus As New List(Of RndvScAu)
                Dim lNewScAuLangs As New List(Of RndvScAuLang)
                Dim lScIcs As New List(Of RndvScIc)
                Dim lNewScIcAus As New List(Of RndvScIcAu)
                Dim lNewScIcAuLangs As New List(Of RndvScIcAuLang)
                Dim lNewScIcLangs As New List(Of RndvScIcLang)
                Dim lScIis As New List(Of RndvScIi)
                Dim lNewScIiLangs As New List(Of RndvScIiLang)
                Dim lNewScIiSpreadSheets As New List(Of RndvScIiSpreadSheet)
                Dim lNewScIiSpreadSheetCells As New List(Of RndvScIiSpreadSheetCell)
                ' Filled from a navigation property of the source sample, not from a separate
                ' query, as are lScAus, lScIcs, lScIis, lScLos, lScPgs and lScMes.
                Dim lScLangs As New List(Of RndvScLang)
                Dim lScLos As New List(Of RndvScLo)
                Dim lNewScScs As New List(Of RndvScSc)
                Dim lNewScPgLangs As New List(Of RndvScPgLang)
                Dim lNewScPgAuLangs As New List(Of RndvScPgAuLang)
                Dim lNewScPgAus As New List(Of RndvScPgAu)
                Dim lScPgs As New List(Of RndvScPg)
                Dim lNewScPaSpcs As New List(Of RndvScPaSpc)
                Dim lNewScPaSpbs As New List(Of RndvScPaSpb)
                Dim lNewScPaSpas As New List(Of RndvScPaSpa)
                Dim lNewScPaLangs As New List(Of RndvScPaLang)
                Dim lNewScPaDcs As New List(Of RndvScPaDc)
                Dim lNewScPaAuLangs As New List(Of RndvScPaAuLang)
                Dim lNewScPaAus As New List(Of RndvScPaAu)
                Dim lNewScPas As New List(Of RndvScPa)
                Dim lNewScMeLangs As New List(Of RndvScMeLang)
                Dim lNewScMeCellSpreadSheetCellOutputs As New List(Of RndvScMeCellSpreadSheetCellOutput)
                Dim lNewScMeCellSpreadSheetCells As New List(Of RndvScMeCellSpreadSheetCell)
                Dim lNewScMeCellSpreadSheets As New List(Of RndvScMeCellSpreadSheet)
                Dim lNewScMeCellOutputs As New List(Of RndvScMeCellOutput)
                Dim lNewScMeCellListOutputs As New List(Of RndvScMeCellListOutput)
                Dim lNewScMeCellListLangs As New List(Of RndvScMeCellListLang)
                Dim lNewScMeCellLists As New List(Of RndvScMeCellList)
                Dim lNewScMeCellInputs As New List(Of RndvScMeCellInput)
                Dim lNewScMeCellLangs As New List(Of RndvScMeCellLang)
                Dim lNewScMeCells As New List(Of RndvScMeCell)
                Dim lNewScMeAuLangs As New List(Of RndvScMeAuLang)
                Dim lNewScMeAus As New List(Of RndvScMeAu)
                Dim lScMes As New List(Of RndvScMe)
                ' Holds one request link per copy, but only when aParentRequest is given.
                Dim lRqScs As New List(Of RndvRqSc)
                ' Receives one audit entry per copy, whichever branch produced the code.
                Dim lAuditEntries As New List(Of RndvUcHs)
                Dim lRequest As RequestRecord
                Dim lParentRequestType As RequestTemplateRecord
                Dim lAuditRecordDescription As String = String.Empty

                ' Loads the parent request and its template version, which are needed to build
                ' request-based codes.
                If aParentRequest IsNot Nothing Then
                    ' Unlike the other reads, this query is not marked AsNoTracking. If no request
                    ' matches, the template query that follows fails when it reads lRequest.RT.
                    lRequest = (From lRq In lSession.Context.RndvRq Where lRq.RQ = aParentRequest.Value).FirstOrDefault

                    lParentRequestType = (From lRequestType In lSession.Context.RndvRt.AsNoTracking
                                          Where lRequestType.RT = lRequest.RT AndAlso lRequestType.VERSION = lRequest.RT_VERSION).FirstOrDefault
                End If

                Dim lMaxSequenceValue As Decimal
                If aParentRequest IsNot Nothing Then
                    ' The query is deferred, so Any and Max each run against the database. Max is
                    ' only called when at least one row exists, because Max on an empty sequence
                    ' throws.
                    Dim lLastExistingRequestSCs = (From lRqSc In lSession.Context.RndvRqSc
                                                   Where lRqSc.RQ = aParentRequest.Value
                                                   Select lRqSc.SEQ)
                    ' For example, existing links with SEQ 1, 2 and 5 give 5, so three copies are
                    ' linked with SEQ 6, 7 and 8. A request with no sample links gives 0, so
                    ' numbering starts at 1.
                    lMaxSequenceValue = If(lLastExistingRequestSCs.Any(), lLastExistingRequestSCs.Max(), 0)
                End If

                ' Lists the new sample IDs in order. The copy loop and the access-right loop both
                ' walk it, so both produce rows for the same IDs.
                Dim lRequestSequencesList As List(Of Decimal) = New List(Of Decimal)
                ' Returns the first value of a range sized to aNumberOfCopies; the loop below
                ' fills in the consecutive IDs from that start.
                Dim lSamplesSequenceStart As Decimal = SequenceGenerator.GetSequenceRange(Of SampleSequenceRecord)(aNumberOfCopies)

                ' The loop runs for i = 0 up to aNumberOfCopies - 1. A start of 1000 with 3 copies
                ' gives IDs 1000, 1001 and 1002. Zero copies gives a limit of -1, so no IDs are
                ' made and an empty list is returned. Because the values are Decimal, 2.5 copies
                ' gives a limit of 1.5 and two iterations.
                Dim lCounter As Decimal = aNumberOfCopies - 1
                Dim i As Decimal = 0

                While i <= lCounter
                    lRequestSequencesList.Add(lSamplesSequenceStart)
                    lSamplesSequenceStart += 1
                    i += 1
                End While

                ' The -1 start means no request counter has been taken yet. After that, each
                ' call's return value is fed into the next call, so numbering continues from one
                ' copy to the next.
                Dim lCounterIncreasedLastTime As Decimal = -1
                Dim lIsNotFirstIteration As Boolean = False

                Dim lDetails As CodeMaskDetails
                ' Holds the mask type returned for the previous copy and is passed into the next
                ' code mask call. On the first copy it holds the enum's default value.
                Dim lCodeMaskType As CodeMaskType

                ' Each pass builds one copy: a DTO and code, an audit entry, the cloned sample
                ' row, one clone of every source child row, and an optional request link.
                For Each lNewSampleSC As Decimal In lRequestSequencesList
                    Dim lSampleDTO As New SampleFullDTO
                    ' The DTO starts as a mapping of the source sample; only the ID and CodeMask
                    ' are then replaced.
                    CustomMapper.Map(lSourceSample, lSampleDTO)
                    lSampleDTO.ID = lNewSampleSC

                    lNewSCname = String.Empty

                    ' The request code path is taken only when the ID was given and both the
                    ' request and its template were found. If either lookup returned Nothing, the
                    ' copy falls back to the sample's own code mask.
                    If aParentRequest IsNot Nothing AndAlso Not lParentRequestType Is Nothing AndAlso Not lRequest Is Nothing Then
                        Dim lParentRequest As RequestFullDTO = New RequestFullDTO
                        CustomMapper.Map(lRequest, lParentRequest)
                        lMaxSequenceValue += 1
                        lDetails = Me.GetCodeMaskForSampleInRequest(lRequestCodeGenerator, lParentRequest, lParentRequestType, lSampleState, lSampleDTO, lIsNotFirstIteration, lCodeMaskType)
                        lNewSCname = lDetails.codeMask
                        lCodeMaskType = lDetails.codeMaskType

                        ' Only a default code mask containing the literal placeholder "[Rq]Seq1"
                        ' gets a request-child counter. Any other mask keeps the code exactly as
                        ' returned.
                        If lCodeMaskType = CodeMaskType.DefaultCodemask AndAlso lNewSCname.Contains("[Rq]Seq1") Then
                            Dim lCounterPlaceholder = "[Rq]Seq1"
                            ' Takes the next counter value for this request, using the previous
                            ' value and the first-copy flag. The result is kept so the next copy
                            ' continues from it.
                            lCounterIncreasedLastTime = GetCounterIncreasedRequestChild(aNumberOfCopies, lRequestCodeGenerator, lCounterIncreasedLastTime, lIsNotFirstIteration, lParentRequest, lCounterPlaceholder)
                            ' Swaps the placeholder in the code for the counter value formatted by
                            ' the request code generator.
                            lNewSCname = GetNewDescriptionWithCounter(lCounterIncreasedLastTime, lNewSCname, lCounterPlaceholder, lRequestCodeGenerator)
                        End If
                    Else
                        lDetails = Me.GetCodeMaskForSample(lClonedEntityCodeGenerator, lSampleState, lIsNotFirstIteration, lCodeMaskType, lSampleDTO)
                        lNewSCname = lDetails.codeMask
                        lCodeMaskType = lDetails.codeMaskType
                    End If

                    ' The DTO returned to the caller gets exactly the code that is stored on the
                    ' cloned sample row and in the audit entry.
                    lSampleDTO.CodeMask = lNewSCname
                    lResultList.Add(lSampleDTO)

                    lIsNotFirstIteration = True

                    ' Built from the final code after any placeholder replacement, so the audit
                    ' entry matches the stored name.
                    lAuditEntries.Add(lRequestCodeGenerator.GetAuditEntryForCodeMask(lSampleDTO, lNewSCname))

                    ' The new root row takes its ID and code from this copy. All child clones
                    ' below are keyed to the same lNewSampleSC, which links them to this row.
                    Dim lSC As SampleSequenceRecord = SampleMapper.CloneSc(lSourceSample, lNewSampleSC, lNewSCname)
                    lScs.Add(lSC)

                    ' Each source child row becomes one new row under the new sample ID. The
                    ' source lists are never filtered or changed, so every copy receives the same
                    ' set of children.
                    For Each lScAu As RndvScAu In lSourceSample.RndvScAu
                        lScAus.Add(SampleMapper.CloneScAu(lScAu, lNewSampleSC))
                    Next
                    For Each lScAuLang As RndvScAuLang In lScAuLangs
                        lNewScAuLangs.Add(SampleMapper.CloneScAuLang(lScAuLang, lNewSampleSC))
                    Next
                    For Each lScIc As RndvScIc In lSourceSample.RndvScIcs
                        lScIcs.Add(SampleMapper.CloneScIc(lScIc, lNewSampleSC))
                    Next
                    For Each lScIcAu As RndvScIcAu In lScIcAus
                        lNewScIcAus.Add(SampleMapper.CloneScIcAu(lScIcAu, lNewSampleSC))
                    Next
                    For Each lScIcAuLang As RndvScIcAuLang In lScIcAuLangs
                        lNewScIcAuLangs.Add(SampleMapper.CloneScIcAuLang(lScIcAuLang, lNewSampleSC))
                    Next
                    For Each lScIcLang As RndvScIcLang In lScIcLangs
                        lNewScIcLangs.Add(SampleMapper.CloneScIcLang(lScIcLang, lNewSampleSC))
                    Next
                    For Each lScIi As RndvScIi In lSourceSample.RndvScIi
                        lScIis.Add(SampleMapper.CloneScIi(lScIi, lNewSampleSC))
                    Next
                    For Each lScIiLang As RndvScIiLang In lScIiLangs
                        lNewScIiLangs.Add(SampleMapper.CloneScIiLang(lScIiLang, lNewSampleSC))
                    Next
                    For Each lScIiSpreadSheet As RndvScIiSpreadSheet In lScIiSpreadSheets
                        lNewScIiSpreadSheets.Add(SampleMapper.CloneScIiSpreadSheet(lScIiSpreadSheet, lNewSampleSC))
                    Next
                    For Each lScIiSpreadSheetCell As RndvScIiSpreadSheetCell In lScIiSpreadSheetCells
                        lNewScIiSpreadSheetCells.Add(SampleMapper.CloneScIiSpreadSheetCell(lScIiSpreadSheetCell, lNewSampleSC))
                    Next
                    For Each lScLang As RndvScLang In lSourceSample.RndvScLang
                        lScLangs.Add(SampleMapper.CloneScLang(lScLang, lNewSampleSC))
                    Next
                    For Each lScLo As RndvScLo In lSourceSample.RndvScLo
                        lScLos.Add(SampleMapper.CloneScLo(lScLo, lNewSampleSC))
                    Next
                    For Each lScSc As RndvScSc In lScScs
                        lNewScScs.Add(SampleMapper.CloneScSc(lScSc, lNewSampleSC))
                    Next
                    For Each lScPgLang As RndvScPgLang In lScPgLangs
                        lNewScPgLangs.Add(SampleMapper.CloneScPgLang(lScPgLang, lNewSampleSC))
                    Next
                    For Each lScPgAuLang As RndvScPgAuLang In lScPgAuLangs
                        lNewScPgAuLangs.Add(SampleMapper.CloneScPgAuLang(lScPgAuLang, lNewSampleSC))
                    Next
                    For Each lScPgAu As RndvScPgAu In lScPgAus
                        lNewScPgAus.Add(SampleMapper.CloneScPgAu(lScPgAu, lNewSampleSC))
                    Next
                    For Each lScPg As RndvScPg In lSourceSample.RndvScPg
                        lScPgs.Add(SampleMapper.CloneScPg(lScPg, lNewSampleSC))
                    Next
                    For Each lScPaSpc As RndvScPaSpc In lScPaSpcs
                        lNewScPaSpcs.Add(SampleMapper.CloneScPaSpc(lScPaSpc, lNewSampleSC))
                    Next
                    For Each lScPaSpb As RndvScPaSpb In lScPaSpbs
                        lNewScPaSpbs.Add(SampleMapper.CloneScPaSpb(lScPaSpb, lNewSampleSC))
                    Next
                    For Each lScPaSpa As RndvScPaSpa In lScPaSpas
                        lNewScPaSpas.Add(SampleMapper.CloneScPaSpa(lScPaSpa, lNewSampleSC))
                    Next
                    For Each lScPaLang As RndvScPaLang In lScPaLangs
                        lNewScPaLangs.Add(SampleMapper.CloneScPaLang(lScPaLang, lNewSampleSC))
                    Next
                    For Each lScPaDc As RndvScPaDc In lScPaDcs
                        lNewScPaDcs.Add(SampleMapper.CloneScPaDc(lScPaDc, lNewSampleSC))
                    Next
                    For Each lScPaAuLang As RndvScPaAuLang In lScPaAuLangs
                        lNewScPaAuLangs.Add(SampleMapper.CloneScPaAuLang(lScPaAuLang, lNewSampleSC))
                    Next
                    For Each lScPaAu As RndvScPaAu In lScPaAus
                        lNewScPaAus.Add(SampleMapper.CloneScPaAu(lScPaAu, lNewSampleSC))
                    Next
                    For Each lScPa As RndvScPa In lScPas
                        lNewScPas.Add(SampleMapper.CloneScPa(lScPa, lNewSampleSC))
                    Next
                    For Each lScMeLang As RndvScMeLang In lScMeLangs
                        lNewScMeLangs.Add(SampleMapper.CloneScMeLang(lScMeLang, lNewSampleSC))
                    Next
                    For Each lScMeCellSpreadSheetCellOutput As RndvScMeCellSpreadSheetCellOutput In lScMeCellSpreadSheetCellOutputs
                        lNewScMeCellSpreadSheetCellOutputs.Add(SampleMapper.CloneScMeCellSpreadSheetCellOutput(lScMeCellSpreadSheetCellOutput, lNewSampleSC))
                    Next
                    For Each lScMeCellSpreadSheetCell As RndvScMeCellSpreadSheetCell In lScMeCellSpreadSheetCells
                        lNewScMeCellSpreadSheetCells.Add(SampleMapper.CloneScMeCellSpreadSheetCell(lScMeCellSpreadSheetCell, lNewSampleSC))
                    Next
                    For Each lScMeCellSpreadSheet As RndvScMeCellSpreadSheet In lScMeCellSpreadSheets
                        lNewScMeCellSpreadSheets.Add(SampleMapper.CloneScMeCellSpreadSheet(lScMeCellSpreadSheet, lNewSampleSC))
                    Next
                    For Each lScMeCellOutput As RndvScMeCellOutput In lScMeCellOutputs
                        lNewScMeCellOutputs.Add(SampleMapper.CloneScMeCellOutput(lScMeCellOutput, lNewSampleSC))
                    Next
                    For Each lScMeCellListOutput As RndvScMeCellListOutput In lScMeCellListOutputs
                        lNewScMeCellListOutputs.Add(SampleMapper.CloneScMeCellListOutput(lScMeCellListOutput, lNewSampleSC))
                    Next
                    For Each lScMeCellListLang As RndvScMeCellListLang In lScMeCellListLangs
                        lNewScMeCellListLangs.Add(SampleMapper.CloneScMeCellListLang(lScMeCellListLang, lNewSampleSC))
                    Next
                    For Each lScMeCellList As RndvScMeCellList In lScMeCellLists
                        lNewScMeCellLists.Add(SampleMapper.CloneScMeCellList(lScMeCellList, lNewSampleSC))
                    Next
                    For Each lScMeCellLang As RndvScMeCellLang In lScMeCellLangs
                        lNewScMeCellLangs.Add(SampleMapper.CloneScMeCellLang(lScMeCellLang, lNewSampleSC))
                    Next
                    For Each lScMeCellInput As RndvScMeCellInput In lScMeCellInputs
                        lNewScMeCellInputs.Add(SampleMapper.CloneScMeCellInput(lScMeCellInput, lNewSampleSC))
                    Next
                    For Each lScMeCell As RndvScMeCell In lScMeCells
                        lNewScMeCells.Add(SampleMapper.CloneScMeCell(lScMeCell, lNewSampleSC))
                    Next
                    For Each lScMeAuLang As RndvScMeAuLang In lScMeAuLangs
                        lNewScMeAuLangs.Add(SampleMapper.CloneScMeAuLang(lScMeAuLang, lNewSampleSC))
                    Next

                    For Each lScMeAu As RndvScMeAu In lScMeAus
                        lNewScMeAus.Add(SampleMapper.CloneScMeAu(lScMeAu, lNewSampleSC))
                    Next

                    ' The source row's SC_VALUE is overwritten with this copy's code before
                    ' cloning, so the row passed to CloneScMe already holds the new code. The next
                    ' copy overwrites it again with its own code.
                    For Each lScMe As RndvScMe In lSourceSample.RndvScMe
                        lScMe.SC_VALUE = lNewSCname
                        lScMes.Add(SampleMapper.CloneScMe(lScMe, lNewSampleSC))
                    Next

                    ' Links the copy to the parent request with the SEQ computed in this pass,
                    ' marked as created from a request.
                    If Not aParentRequest Is Nothing Then
                        Dim lNewRqSc As New RndvRqSc
                        lNewRqSc.RQ = aParentRequest.Value
                        lNewRqSc.SC = lSC.SC
                        lNewRqSc.SEQ = lMaxSequenceValue
                        lNewRqSc.WHAT = What.CreatedFromRequest.GetDescription
                        lRqScs.Add(lNewRqSc)
                    End If
                Next

                ' The rows from every copy are only queued here. They are written in one batch by
                ' SaveChanges at the end of the outer session, after the access-right session has
                ' saved.
                lSession.Context.RndvSc.AddRange(lScs)
                lSession.Context.RndvScAu.AddRange(lScAus)
                lSession.Context.RndvScAuLang.AddRange(lNewScAuLangs)
                lSession.Context.RndvScIc.AddRange(lScIcs)
                lSession.Context.RndvScIcAu.AddRange(lNewScIcAus)
                lSession.Context.RndvScIcAuLang.AddRange(lNewScIcAuLangs)
                lSession.Context.RndvScIcLang.AddRange(lNewScIcLangs)
                lSession.Context.RndvScIi.AddRange(lScIis)
                lSession.Context.RndvScIiLang.AddRange(lNewScIiLangs)
                lSession.Context.RndvScIiSpreadSheet.AddRange(lNewScIiSpreadSheets)
                lSession.Context.RndvScIiSpreadSheetCell.AddRange(lNewScIiSpreadSheetCells)
                lSession.Context.RndvScLang.AddRange(lScLangs)
                lSession.Context.RndvScLo.AddRange(lScLos)
                lSession.Context.RndvScSc.AddRange(lNewScScs)
                lSession.Context.RndvScPgLang.AddRange(lNewScPgLangs)
                lSession.Context.RndvScPgAuLang.AddRange(lNewScPgAuLangs)
                lSession.Context.RndvScPgAu.AddRange(lNewScPgAus)
                lSession.Context.RndvScPg.AddRange(lScPgs)
                lSession.Context.RndvScPaSpc.AddRange(lNewScPaSpcs)
                lSession.Context.RndvScPaSpb.AddRange(lNewScPaSpbs)
                lSession.Context.RndvScPaSpa.AddRange(lNewScPaSpas)
                lSession.Context.RndvScPaLang.AddRange(lNewScPaLangs)
                lSession.Context.RndvScPaDc.AddRange(lNewScPaDcs)
                lSession.Context.RndvScPaAuLang.AddRange(lNewScPaAuLangs)
                lSession.Context.RndvScPaAu.AddRange(lNewScPaAus)
                lSession.Context.RndvScPa.AddRange(lNewScPas)
                lSession.Context.RndvScMeLang.AddRange(lNewScMeLangs)
                lSession.Context.RndvScMeCellSpreadSheetCellOutput.AddRange(lNewScMeCellSpreadSheetCellOutputs)
                lSession.Context.RndvScMeCellSpreadSheetCell.AddRange(lNewScMeCellSpreadSheetCells)
                lSession.Context.RndvScMeCellSpreadSheet.AddRange(lNewScMeCellSpreadSheets)
                lSession.Context.RndvScMeCellOutput.AddRange(lNewScMeCellOutputs)
                lSession.Context.RndvScMeCellListOutput.AddRange(lNewScMeCellListOutputs)
                lSession.Context.RndvScMeCellListLang.AddRange(lNewScMeCellListLangs)
                lSession.Context.RndvScMeCellList.AddRange(lNewScMeCellLists)
                lSession.Context.RndvScMeCellInput.AddRange(lNewScMeCellInputs)
                lSession.Context.RndvScMeCellLang.AddRange(lNewScMeCellLangs)
                lSession.Context.RndvScMeCell.AddRange(lNewScMeCells)
                lSession.Context.RndvScMeAuLang.AddRange(lNewScMeAuLangs)
                lSession.Context.RndvScMeAu.AddRange(lNewScMeAus)
                lSession.Context.RndvScMe.AddRange(lScMes)
                lSession.Context.RndvRqSc.AddRange(lRqScs)
                ' The audit entries go into the same session as the cloned rows, so they are saved
                ' in the same call.
                lSession.Context.RndvUcHs.AddRange(lAuditEntries)

                'Create object access right entries for cloned entities
                Using lSessionAccessRight As ISession(Of RnDConnection) = Factory.SessionFactoryLocator.Factory.Create(Session.ConnectionName, DatabaseAccessMode.ReadWrite, Session.TimeZoneId, TransactionScopeOption.RequiresNew, False, Nothing, Nothing, Nothing, False)
                    Dim lScAcs As List(Of RndvScAc) = (From lScAc As RndvScAc In lSessionAccessRight.Context.RndvScAc.AsNoTracking
                                                       Where lScAc.SC = aSample.Value
                                                       Select lScAc).ToList
                    Dim lScIcAcs As List(Of RndvScIcAc) = (From lScIcAc As RndvScIcAc In lSessionAccessRight.Context.RndvScIcAc.AsNoTracking
                                                           Where lScIcAc.SC = aSample.Value
                                                           Select lScIcAc).ToList
                    Dim lScIiAcs As List(Of RndvScIiAc) = (From lScIiAc As RndvScIiAc In lSessionAccessRight.Context.RndvScIiAc.AsNoTracking
                                                           Where lScIiAc.SC = aSample.Value
                                                           Select lScIiAc).ToList
                    Dim lScMeAcs As List(Of RndvScMeAc) = (From lScMeAc As RndvScMeAc In lSessionAccessRight.Context.RndvScMeAc.AsNoTracking
                                                           Where lScMeAc.SC = aSample.Value
                                                           Select lScMeAc).ToList
                    Dim lScPaAcs As List(Of RndvScPaAc) = (From lScPaAc As RndvScPaAc In lSessionAccessRight.Context.RndvScPaAc.AsNoTracking
                                                           Where lScPaAc.SC = aSample.Value
                                                           Select lScPaAc).ToList
                    Dim lScPgAcs As List(Of RndvScPgAc) = (From lScPgAc As RndvScPgAc In lSessionAccessRight.Context.RndvScPgAc.AsNoTracking
                                                           Where lScPgAc.SC = aSample.Value
                                                           Select lScPgAc).ToList
                    ' Like the main clone lists, these gather rows for all copies; each source
                    ' access-right row is copied once per new ID.
                    Dim lNewScAcs As New List(Of RndvScAc)
                    Dim lNewScIcAcs As New List(Of RndvScIcAc)
                    Dim lNewScIiAcs As New List(Of RndvScIiAc)
                    Dim lNewScPgAcs As New List(Of RndvScPgAc)
                    Dim lNewScPaAcs As New List(Of RndvScPaAc)
                    Dim lNewScMeAcs As New List(Of RndvScMeAc)
                    ' Walks the same ID list as the main loop, so every new sample gets the source
                    ' sample's access rights. With 2 source RndvScAc rows and 3 copies, lNewScAcs
                    ' holds 6 rows.
                    For Each lNewSampleSC As Decimal In lRequestSequencesList
                        For Each lScAc As RndvScAc In lScAcs
                            lNewScAcs.Add(SampleMapper.CloneScAc(lScAc, lNewSampleSC))
                        Next
                        For Each lScIcAc As RndvScIcAc In lScIcAcs
                            lNewScIcAcs.Add(SampleMapper.CloneScIcAc(lScIcAc, lNewSampleSC))
                        Next
                        For Each lScIiAc As RndvScIiAc In lScIiAcs
                            lNewScIiAcs.Add(SampleMapper.CloneScIiAc(lScIiAc, lNewSampleSC))
                        Next
                        For Each lScPgAc As RndvScPgAc In lScPgAcs
                            lNewScPgAcs.Add(SampleMapper.CloneScPgAc(lScPgAc, lNewSampleSC))
                        Next
                        For Each lScPaAc As RndvScPaAc In lScPaAcs
                            lNewScPaAcs.Add(SampleMapper.CloneScPaAc(lScPaAc, lNewSampleSC))
                        Next
                        For Each lScMeAc As RndvScMeAc In lScMeAcs
                            lNewScMeAcs.Add(SampleMapper.CloneScMeAc(lScMeAc, lNewSampleSC))
                        Next
                    Next
                    lSessionAccessRight.Context.RndvScAc.AddRange(lNewScAcs)
                    lSessionAccessRight.Context.RndvScIcAc.AddRange(lNewScIcAcs)
                    lSessionAccessRight.Context.RndvScIiAc.AddRange(lNewScIiAcs)
                    lSessionAccessRight.Context.RndvScPgAc.AddRange(lNewScPgAcs)
                    lSessionAccessRight.Context.RndvScPaAc.AddRange(lNewScPaAcs)
                    lSessionAccessRight.Context.RndvScMeAc.AddRange(lNewScMeAcs)
                    ' History is switched off on this session before it saves, so the access-right
                    ' rows are saved without history entries.
                    lSessionAccessRight.Context.IsHistoryEnabled = False
                    lSessionAccessRight.SaveChanges("Object access rights initialization", True, True)
                End Using
                ' The save description names the source sample's SC_VALUE, not any of the new
                ' codes.
                Dim lDescription As String = "Cloning Sample [" & lSourceSample.SC_VALUE & "]"
                ' Writes all cloned sample rows, request links and audit entries in one
                ' SaveChanges call on the main session.
                lSession.SaveChanges(lDescription, True, True)
            End Using
            ' Returned only after both saves complete. An exception in either save leaves the
            ' method without a result.
            Return lResultList
        End Function

        ''' <summary>
        ''' Clones the specified samples.
        ''' </summary>
        ''' <param name="aSample">A sample.</param>
        ''' <param name="aNumberOfCopies">A number of copies.</param>
        ''' <param name="aParentRequest">A parent request.</param>
        ''' <returns>List of cloned samples.</returns>
        Private Function ISample_Clone(aSample As Decimal?, aNumberOfCopies As Decimal, Optional aParentRequest As Decimal? = Nothing) As List(Of SampleFullDTO) Implements ISample.Clone
            ' Exposes the Friend Clone through ISample, passing all three arguments unchanged.
            Return Clone(aSample, aNumberOfCopies, aParentRequest)
        End Function
    End Class

End Namespace
