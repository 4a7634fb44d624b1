Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Model.EF

Namespace ParameterProfile
    ''' <summary>
    ''' Reads and saves the A, B and C spec sets [RndvPpSpa, RndvPpSpb, RndvPpSpc] of a parameter
    ''' definition of a parameter profile. The three entities share their column names, so one
    ''' late-bound copy serves all of them.
    ''' </summary>
    Public Class ParameterProfileParameterDefinitionSpecs
        Inherits BusinessObject
        Implements IParameterProfileParameterDefinitionSpecs

        ''' <summary>
        ''' This order sets the order of the DTOs from GetHeaders. The letters are the only Type
        ''' values that FindSpec and Update act on.
        ''' </summary>
        Private Shared ReadOnly mSpecTypes As String() = {"A", "B", "C"}

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Always three DTOs, in the order A, B, C. A set with no stored row carries only its keys
        ''' and Type.
        ''' </summary>
        Friend Function GetHeaders(aParamProfileId As Decimal?, aParamProfileVersion As Decimal?, aContext As Decimal, akey1 As String, akey2 As String, akey3 As String, akey4 As String, akey5 As String,
                                   aParamDefinitionId As Decimal?, aSequence As Decimal?) As IEnumerable(Of SpecSetDTO) Implements IParameterProfileParameterDefinitionSpecs.GetHeaders
            ' One DTO is added per letter even when no row is found. The context keys go into it
            ' exactly as passed.
            Dim lResult As New List(Of SpecSetDTO)
            For Each lType In mSpecTypes
                Dim lSpec As New SpecSetDTO With {.Type = lType, .ParameterProfile = aParamProfileId, .Version = aParamProfileVersion, .ParameterDefinition = aParamDefinitionId, .Sequence = aSequence,
                    .CONTEXT = aContext, .CONTEXT_KEY1 = akey1, .CONTEXT_KEY2 = akey2, .CONTEXT_KEY3 = akey3, .CONTEXT_KEY4 = akey4, .CONTEXT_KEY5 = akey5,
                    .WarningLimit = "", .WarningSpec = "", .WarningTarget = ""}
                ' FindSpec converts blank keys to a single space before matching. It returns
                ' Nothing when any of the four ids is Nothing.
                Dim lEntity As Object = FindSpec(lSpec)
                ' The members are read late-bound by name on whichever spec entity was found. A
                ' column missing on one of the three types fails only at run time.
                If lEntity IsNot Nothing Then
                    lSpec.ParameterDefinitionVersion = lEntity.PR_VERSION
                    lSpec.LowLimit = lEntity.LOW_LIMIT
                    lSpec.HighLimit = lEntity.HIGH_LIMIT
                    lSpec.LowSpec = lEntity.LOW_SPEC
                    lSpec.HighSpec = lEntity.HIGH_SPEC
                    lSpec.LowDeviation = lEntity.LOW_DEV
                    lSpec.HighDeviation = lEntity.HIGH_DEV
                    lSpec.Target = lEntity.TARGET
                    lSpec.RelativeLowDeviation = lEntity.REL_LOW_DEV
                    lSpec.RelativeHighDeviation = lEntity.REL_HIGH_DEV
                End If
                lResult.Add(lSpec)
            Next
            Return lResult
        End Function

        ''' <summary>
        ''' Writes each new spec set that has no old counterpart with the same keys and Type, or
        ''' differs from it: the stored row is updated, or a new row is added.
        ''' </summary>
        Friend Sub Update(ByVal aNewSpecs As List(Of SpecSetDTO), ByVal aOldSpecs As List(Of SpecSetDTO))
            ' The comparer is built once for SpecSetDTO and reused for every pair.
            Dim lComparer = CompareObjectsUtils.GetObjectComparer(GetType(SpecSetDTO))
            For Each lNewSpec In aNewSpecs
                ' Old and new are paired by HasSameKeys, which compares the keys as they are,
                ' without blank-to-space conversion. Keys "" and " " do not pair, so that new spec
                ' is written.
                Dim lOldSpec = aOldSpecs.FirstOrDefault(Function(x) HasSameKeys(x, lNewSpec))
                ' A spec with an equal old counterpart is skipped. One with no counterpart is
                ' always written.
                If lOldSpec IsNot Nothing AndAlso lComparer.Compare(lNewSpec, lOldSpec).AreEqual Then Continue For

                ' A found row is tracked by the context, so the assignments below update it in
                ' place.
                Dim lEntity As Object = FindSpec(lNewSpec)
                Dim lIsNew = lEntity Is Nothing
                If lIsNew Then
                    ' A Type other than A, B or C gets no entity and is skipped without error.
                    Select Case lNewSpec.Type
                        Case "A" : lEntity = New RndvPpSpa()
                        Case "B" : lEntity = New RndvPpSpb()
                        Case "C" : lEntity = New RndvPpSpc()
                        Case Else : Continue For
                    End Select
                    ' FindSpec returns Nothing for a spec missing any of the four ids, so such a
                    ' spec reaches this line, and .Value on a Nothing id throws
                    ' InvalidOperationException.
                    lEntity.PP = lNewSpec.ParameterProfile.Value
                    lEntity.VERSION = lNewSpec.Version.Value
                    lEntity.CONTEXT = lNewSpec.CONTEXT
                    ' Keys are stored in the same single-space form that FindSpec searches for, so
                    ' a later Update finds this row again instead of adding a second one.
                    lEntity.CONTEXT_KEY1 = StoredKey(lNewSpec.CONTEXT_KEY1)
                    lEntity.CONTEXT_KEY2 = StoredKey(lNewSpec.CONTEXT_KEY2)
                    lEntity.CONTEXT_KEY3 = StoredKey(lNewSpec.CONTEXT_KEY3)
                    lEntity.CONTEXT_KEY4 = StoredKey(lNewSpec.CONTEXT_KEY4)
                    lEntity.CONTEXT_KEY5 = StoredKey(lNewSpec.CONTEXT_KEY5)
                    lEntity.PR = lNewSpec.ParameterDefinition.Value
                    lEntity.SEQ = lNewSpec.Sequence.Value
                End If
                ' A missing parameter definition version is stored as 0.
                lEntity.PR_VERSION = If(lNewSpec.ParameterDefinitionVersion, 0D)
                lEntity.LOW_LIMIT = lNewSpec.LowLimit
                lEntity.HIGH_LIMIT = lNewSpec.HighLimit
                lEntity.LOW_SPEC = lNewSpec.LowSpec
                lEntity.HIGH_SPEC = lNewSpec.HighSpec
                lEntity.LOW_DEV = lNewSpec.LowDeviation
                lEntity.HIGH_DEV = lNewSpec.HighDeviation
                lEntity.TARGET = lNewSpec.Target
                lEntity.REL_LOW_DEV = lNewSpec.RelativeLowDeviation
                lEntity.REL_HIGH_DEV = lNewSpec.RelativeHighDeviation

                ' Only A, B or C get this far, because a found row implies one of those types. The
                ' audit action depends on both the letter and whether the row is new.
                Select Case lNewSpec.Type
                    Case "A" : lEntity.WHAT = If(lIsNew, What.SPECIFIC_DEFINITION_ADD, What.SPECIFIC_DEFINITION_CHANGE).ToString()
                    Case "B" : lEntity.WHAT = If(lIsNew, What.SPECIFIC_PARAMETER_PROFILE_ADD, What.SPECIFIC_PARAMETER_PROFILE_CHANGE).ToString()
                    Case "C" : lEntity.WHAT = If(lIsNew, What.SPECIFIC_CONTEXT_ADD, What.SPECIFIC_CONTEXT_CHANGE).ToString()
                End Select
                ' WHAT has to be set first, because the audit description is built from it.
                AddDescriptionToAudit(CType(lEntity, IAuditable), CDec(lEntity.PR))
                ' Only new rows are added; found rows are already tracked. Nothing is saved here:
                ' the changes stay in the context until it is saved.
                If lIsNew Then Session.Context.Set(lEntity.GetType()).Add(lEntity)
            Next
        End Sub

        ''' <summary>
        ''' The typed overloads take one spec row each and pass on its PR. The row's WHAT must
        ''' already be set.
        ''' </summary>
        Friend Sub AddDescriptionToAudit(ByVal aSpec As RndvPpSpa)
            AddDescriptionToAudit(aSpec, aSpec.PR)
        End Sub

        Friend Sub AddDescriptionToAudit(ByVal aSpec As RndvPpSpb)
            AddDescriptionToAudit(aSpec, aSpec.PR)
        End Sub

        Friend Sub AddDescriptionToAudit(ByVal aSpec As RndvPpSpc)
            AddDescriptionToAudit(aSpec, aSpec.PR)
        End Sub

        ''' <summary>
        ''' Sets the audit text of the spec row (WHAT set before), with the parameter's short
        ''' description.
        ''' </summary>
        Private Sub AddDescriptionToAudit(ByVal aSpec As IAuditable, ByVal aParameterDefinitionId As Decimal)
            ' Looks the parameter definition up by id. When none is found, PR_SHORT_DESC is passed
            ' as Nothing.
            Dim lPr = Session.Context.RndvPr.FirstOrDefault(Function(x) x.PR = aParameterDefinitionId)
            Dim lOtherInfo As New Dictionary(Of String, Object) From {{"PR_SHORT_DESC", If(lPr Is Nothing, Nothing, lPr.SHORT_DESC)}}
            ' Passes the row's WHAT, the session and the short description under the key
            ' PR_SHORT_DESC.
            SetAuditWhatDescription(aSpec, aSpec.WHAT, Session, Nothing, lOtherInfo)
        End Sub

        ''' <summary>Unused context keys are stored as a single space.</summary>
        Private Shared Function StoredKey(aKey As String) As String
            ' Both Nothing and "" become " "; any other value, such as "K1", is kept as it is.
            Return If(String.IsNullOrEmpty(aKey), " ", aKey)
        End Function

        ''' <summary>
        ''' Two Nothing ids count as equal under Nullable.Equals. The string keys are compared raw.
        ''' </summary>
        Private Shared Function HasSameKeys(aSpec As SpecSetDTO, aOther As SpecSetDTO) As Boolean
            Return aSpec.Type = aOther.Type AndAlso Nullable.Equals(aSpec.ParameterProfile, aOther.ParameterProfile) AndAlso Nullable.Equals(aSpec.Version, aOther.Version) AndAlso
                   aSpec.CONTEXT = aOther.CONTEXT AndAlso aSpec.CONTEXT_KEY1 = aOther.CONTEXT_KEY1 AndAlso aSpec.CONTEXT_KEY2 = aOther.CONTEXT_KEY2 AndAlso aSpec.CONTEXT_KEY3 = aOther.CONTEXT_KEY3 AndAlso
                   aSpec.CONTEXT_KEY4 = aOther.CONTEXT_KEY4 AndAlso aSpec.CONTEXT_KEY5 = aOther.CONTEXT_KEY5 AndAlso
                   Nullable.Equals(aSpec.ParameterDefinition, aOther.ParameterDefinition) AndAlso Nullable.Equals(aSpec.Sequence, aOther.Sequence)
        End Function

        ''' <summary>
        ''' The stored row of the spec set named by the DTO's Type, or Nothing.
        ''' </summary>
        Private Function FindSpec(aSpec As SpecSetDTO) As Object
            ' A spec with any of the four ids missing cannot name a stored row.
            If Not (aSpec.ParameterProfile.HasValue AndAlso aSpec.Version.HasValue AndAlso aSpec.ParameterDefinition.HasValue AndAlso aSpec.Sequence.HasValue) Then Return Nothing
            ' The values are copied into plain locals so the query lambdas capture simple values
            ' rather than DTO members.
            Dim lPp = aSpec.ParameterProfile.Value, lVersion = aSpec.Version.Value, lPr = aSpec.ParameterDefinition.Value, lSeq = aSpec.Sequence.Value, lContext = aSpec.CONTEXT
            Dim lKey1 = StoredKey(aSpec.CONTEXT_KEY1)
            Dim lKey2 = StoredKey(aSpec.CONTEXT_KEY2)
            Dim lKey3 = StoredKey(aSpec.CONTEXT_KEY3)
            Dim lKey4 = StoredKey(aSpec.CONTEXT_KEY4)
            Dim lKey5 = StoredKey(aSpec.CONTEXT_KEY5)
            ' The Type picks the table. An unknown letter falls through to Nothing.
            Select Case aSpec.Type
                Case "A"
                    Return Session.Context.RndvPpSpa.FirstOrDefault(Function(x) x.PP = lPp AndAlso x.VERSION = lVersion AndAlso x.CONTEXT = lContext AndAlso x.CONTEXT_KEY1 = lKey1 AndAlso x.CONTEXT_KEY2 = lKey2 AndAlso
                                                                        x.CONTEXT_KEY3 = lKey3 AndAlso x.CONTEXT_KEY4 = lKey4 AndAlso x.CONTEXT_KEY5 = lKey5 AndAlso x.PR = lPr AndAlso x.SEQ = lSeq)
                Case "B"
                    Return Session.Context.RndvPpSpb.FirstOrDefault(Function(x) x.PP = lPp AndAlso x.VERSION = lVersion AndAlso x.CONTEXT = lContext AndAlso x.CONTEXT_KEY1 = lKey1 AndAlso x.CONTEXT_KEY2 = lKey2 AndAlso
                                                                        x.CONTEXT_KEY3 = lKey3 AndAlso x.CONTEXT_KEY4 = lKey4 AndAlso x.CONTEXT_KEY5 = lKey5 AndAlso x.PR = lPr AndAlso x.SEQ = lSeq)
                Case "C"
                    Return Session.Context.RndvPpSpc.FirstOrDefault(Function(x) x.PP = lPp AndAlso x.VERSION = lVersion AndAlso x.CONTEXT = lContext AndAlso x.CONTEXT_KEY1 = lKey1 AndAlso x.CONTEXT_KEY2 = lKey2 AndAlso
                                                                        x.CONTEXT_KEY3 = lKey3 AndAlso x.CONTEXT_KEY4 = lKey4 AndAlso x.CONTEXT_KEY5 = lKey5 AndAlso x.PR = lPr AndAlso x.SEQ = lSeq)
            End Select
            Return Nothing
        End Function

    End Class
End Namespace
