' Records a propagated method cell output as a new method measurement on a sample parameter.
' InitAndSaveMethod finds the target parameter row and maps its existing method rows into stubs.
' It then creates a new method through Method.InitMethod and fills it with the transformed output
' value and the target keys. It saves the whole list in one call and writes the new node number
' and reanalysis flag back onto the output. TryGetMethodSeqFromLink supplies a sequence when the
' new stub has none, and TryOverrideFormatAndUnit fills only empty format and unit values.
Imports RnD.Common.DI
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Collections
Imports RnD.BusinessLayer.EF.Services
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.BL
Imports RnD.BusinessLayer.Interfaces.Model
Imports LorriVio.Logger
Imports RnD.Messages.Interfaces


Namespace Sample
Partial Public Class SampleMethodCellOutputPropagation
    Inherits BusinessObject

    Private Sub InitAndSaveMethod(aMethodCellOutput As MethodCellOutputStub, aMethodDefinitionVersion As Decimal)
        Dim lLog = LogManager.GetLogger(GetType(SampleMethodCellOutputPropagation))
        Dim lMethodStubList As New List(Of MethodStub),
            lkList As IEnumerable(Of MethodStub), lMthdStub As MethodStub
        Dim lRndvScPa As RndvScPa

        ' Finds the row by sample id plus the save group, parameter and node keys; if no row
        ' matches, the error is logged rather than thrown and nothing is saved.
        lRndvScPa = Me.Session.Context.RndvScPa.FindFast(Me.Session.Context, aMethodCellOutput.SampleId, aMethodCellOutput.SaveParameterGroup, aMethodCellOutput.SaveParameterGroupNode, aMethodCellOutput.SaveParameter, aMethodCellOutput.SaveParameterNode)
        If lRndvScPa Is Nothing Then
            lLog.Error(GetTranslatedException("OutputPropagationPG"))
            Exit Sub
        End If

        If (lRndvScPa.RndvScMes IsNot Nothing) Then
            ' Existing method rows are saved together with the new one, ordered by MENODE.
            For Each lRndvScMe In lRndvScPa.RndvScMes.OrderBy(Function(x) x.MENODE)
                lMthdStub = New MethodStub
                CustomMapper.Map(lRndvScMe, lMthdStub)
                lMethodStubList.Add(lMthdStub)
            Next
        End If

        Try
            lkList = Method.InitMethod(aMethodCellOutput.SaveMethod,
                        aMethodDefinitionVersion,
                        New Decimal?(0D),
                        aMethodCellOutput.SaveParameter,
                        lRndvScPa.PR_VERSION.Value,
                        New Decimal?(1D),
                        ModifyFlag.Insert,
                        lRndvScPa.PA_SHORT_DESC,
                        aMethodCellOutput)

        Catch ex As Exception
            ' Unwraps one level of inner exception, so the caller sees the underlying message as a
            ' BusinessException.
            Throw New BusinessException(If(ex.InnerException, ex).Message)
        End Try

        ' Only the first initialized stub is used; if InitMethod returns none, nothing is saved
        ' and the output stays unchanged.
        If lkList.Any() Then

            lMthdStub = lkList.First
            ' Converts the output value from its own unit and format into those of the initialized
            ' method.
            Dim lResult = TransformResult(aMethodCellOutput, aMethodCellOutput.Unit, aMethodCellOutput.Format, lMthdStub.Unit, lMthdStub.Format)
            lMthdStub.SampleId = aMethodCellOutput.SampleId
            lMthdStub.ParameterGroup = aMethodCellOutput.SaveParameterGroup
            ' A missing node on the output becomes node 0 on the method.
            lMthdStub.ParameterGroupNode = If(aMethodCellOutput.SaveParameterGroupNode, 0D)
            lMthdStub.Parameter = aMethodCellOutput.SaveParameter
            lMthdStub.ParameterNode = If(aMethodCellOutput.SaveParameterNode, 0D)
            lMthdStub.Method = aMethodCellOutput.SaveMethod
            ' A null decimal stays null; any other value is converted to Double.
            lMthdStub.ValueF = If(lResult.DecimalValue Is Nothing, CType(Nothing, Double?), CDbl(lResult.DecimalValue.Value))
            lMthdStub.ValueS = lResult.StringValue

            lMthdStub.ModifyFlag = ModifyFlag.Insert
            'atrastais mērijuma datums, vai tekošais datums

            lMthdStub.Sequence = If(lMthdStub.Sequence, TryGetMethodSeqFromLink(aMethodCellOutput, lRndvScPa.PR_VERSION.Value))

            lMthdStub.IsOutputPropagation = True
            ' A start date set during initialization is kept, but the end date is always the
            ' current client time.
            If Not lMthdStub.ExecutionStartDate.HasValue Then
                lMthdStub.ExecutionStartDate = TimeZone.ClientTimeZoneNow()
            End If

            lMthdStub.ExecutionEndDate = TimeZone.ClientTimeZoneNow()
            lMethodStubList.Add(lMthdStub)

            'Parametra saglabāšana
            Dim lResultSave = Method.Save(lMethodStubList)

            Dim errors = New List(Of BusinessException)
            If Not lResultSave.IsCompletelySaved Then

                ' Gathers the BusinessException of each unsaved stub so that all failures are
                ' thrown together.
                errors.AddRange(lResultSave.UnsavedItems.Select(Function(lPaStub) lPaStub.ErrorContainer.BusinessException))

                Throw New AggregateException(errors)
            End If

            ' These values are known only after the save, so they are written back to the output
            ' here.
            aMethodCellOutput.SaveMethodNode = lMthdStub.NodeNumber
            aMethodCellOutput.SaveReanalysis = lMthdStub.Reanalysis
        End If
    End Sub

    ''' <summary>
    ''' Returns SEQ only when exactly one link row matches parameter, version and method. Take(2) is
    ''' enough to tell one match from several; for example, two matches return Nothing.
    ''' </summary>
    Private Function TryGetMethodSeqFromLink(aMethodCellOutput As MethodCellOutputStub, aParameterVersion As Decimal) As Decimal?

        Dim lSimilarSeq = (From x In Me.Session.Context.RndvPrMt
                           Where x.PR = aMethodCellOutput.SaveParameter AndAlso x.VERSION = aParameterVersion AndAlso x.MT = aMethodCellOutput.SaveMethod
                           Select x.SEQ).Take(2)

        Dim lSimilarSeqList = lSimilarSeq.ToList

        If (lSimilarSeqList.Count = 1) Then
            Return lSimilarSeqList.First
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Fills only blank values: a Format of "0.00" is kept, while an empty Unit takes aUnit.
    ''' </summary>
    Private Sub TryOverrideFormatAndUnit(aEntityWithValues As IHasValues, aFormat As String, aUnit As String)
        If (String.IsNullOrEmpty(aEntityWithValues.Format)) Then
            aEntityWithValues.Format = aFormat
        End If
        If (String.IsNullOrEmpty(aEntityWithValues.Unit)) Then
            aEntityWithValues.Unit = aUnit
        End If
    End Sub

End Class
End Namespace
