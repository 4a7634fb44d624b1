' Reads, numbers and audits the attribute rows that link a request template version to a sample
' type. GetHeaders pulls the matching rows from the session context and maps each one to an
' AttributeDTO. It then adds descriptions and value lists to them and returns an in-memory
' queryable, which the interface method forwards to. The three audit hooks each return an
' AttributeAuditDetails holding an action description, plus the sample type short description from
' GetAuditDetails when the entity has the right type. GetSequenceNumber picks the next attribute
' sequence from both tracked and stored rows.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.Security

Namespace RequestTemplate
    Public Class RequestTemplateSampleTypeAttributes
        Inherits AttributeBase(Of RndvRtStAu, RndvRtSt)
        Implements IRequestTemplateSampleTypeAttributes

        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Filters on all five keys and orders by AUSEQ, so callers get the attributes in their
        ''' stored order; because the result is a materialised list wrapped with AsQueryable, any
        ''' further query operators run in memory rather than against the database.
        ''' </summary>
        Friend Function GetHeaders(ByVal aRequestTemplateId? As Decimal, ByVal aRequestTemplateVersion? As Decimal, ByVal aSampleTypeId? As Decimal, ByVal aSampleTypeVersion? As Decimal, ByVal aSampleTypeSequence? As Decimal) As IQueryable(Of AttributeDTO)
            Dim result = New List(Of AttributeDTO)()
            Dim resultList = (From lUvrtstau In Me.[Session].Context.RndvRtStAu.Where(Function(lUvrtstau) lUvrtstau.RT = aRequestTemplateId AndAlso lUvrtstau.VERSION = aRequestTemplateVersion AndAlso lUvrtstau.ST = aSampleTypeId AndAlso lUvrtstau.ST_VERSION = aSampleTypeVersion AndAlso lUvrtstau.SEQ = aSampleTypeSequence) Order By lUvrtstau.AUSEQ).ToList()
            For Each lUvrtstaus As RndvRtStAu In resultList
                Dim lAttributeTypeDTO = New AttributeDTO()
                RnD.BusinessLayer.EF.Common.CustomMapper.Map(lUvrtstaus, lAttributeTypeDTO)
                result.Add(lAttributeTypeDTO)
            Next
            ' The mapped list is enriched in place after mapping, so both calls see every DTO
            ' before it is returned.
            Me.Attributes.TryPopulateDescriptions(result)
            FillValueList(result)
            Return result.AsQueryable()
        End Function

        Private Function IRequestTemplateSampleTypeAttributes_GetHeaders(ByVal aRequestTemplateId? As Decimal, ByVal aRequestTemplateVersion? As Decimal, ByVal aSampleTypeId? As Decimal, ByVal aSampleTypeVersion? As Decimal, ByVal aSampleTypeSequence? As Decimal) As IQueryable(Of AttributeDTO) Implements IRequestTemplateSampleTypeAttributes.GetHeaders
            Return GetHeaders(aRequestTemplateId, aRequestTemplateVersion, aSampleTypeId, aSampleTypeVersion, aSampleTypeSequence)
        End Function

        ''' <summary>
        ''' When the object is not a RndvRtStAu, Values stays unset but What is still filled, so an
        ''' audit entry is produced either way.
        ''' </summary>
        Protected Friend Overrides Function GetUpdatedState(ByVal aEntityObject As Object) As AttributeAuditDetails
            Dim result = New AttributeAuditDetails()
            Dim currentRtSaAu As RndvRtStAu = TryCast(aEntityObject, RndvRtStAu)
            If Not IsNothing(currentRtSaAu) Then
                result.Values = GetAuditDetails(currentRtSaAu)
            End If
            result.What = What.UpdateRTtoSTAttribute.GetDescription()

            Return result
        End Function

        Protected Friend Overrides Function GetAddedState(ByVal aEntityObject As Object) As AttributeAuditDetails
            Dim result = New AttributeAuditDetails()
            Dim currentRtSaAu As RndvRtStAu = TryCast(aEntityObject, RndvRtStAu)
            If Not IsNothing(currentRtSaAu) Then
                result.Values = GetAuditDetails(currentRtSaAu)
            End If
            result.What = What.AddRTtoSTAttribute.GetDescription()
            Return result
        End Function

        Protected Friend Overrides Function GetDeletedState(ByVal aEntityObject As Object) As AttributeAuditDetails
            Dim result = New AttributeAuditDetails()
            Dim currentRtSaAu As RndvRtStAu = TryCast(aEntityObject, RndvRtStAu)
            If Not IsNothing(currentRtSaAu) Then
                result.Values = GetAuditDetails(currentRtSaAu)
            End If
            result.What = What.DeleteRTtoSTAttribute.GetDescription()
            Return result
        End Function

        ''' <summary>
        ''' Combines Local, which holds tracked entities including added ones not yet saved, with
        ''' rows queried from the database. Two attributes added before one save therefore get
        ''' distinct numbers. Example: stored AUSEQ 1 and 2 plus an unsaved 3 gives 4. A row that is
        ''' both tracked and stored is counted twice, which does not change the maximum. Matching
        ''' ignores ST_VERSION and SEQ, so all versions and sequences of a sample type share one
        ''' numbering.
        ''' </summary>
        Protected Overrides Function GetSequenceNumber(ByVal aParentInstance As RndvRtSt) As Decimal
            Dim lAttributes = Me.Session.Context.RndvRtStAu.Local.Where(Function(aX) aX.RT = aParentInstance.RT AndAlso aX.VERSION = aParentInstance.VERSION AndAlso aX.ST = aParentInstance.ST).ToList()
            lAttributes.AddRange((From aX In Me.Session.Context.RndvRtStAu Where aX.RT = aParentInstance.RT AndAlso aX.VERSION = aParentInstance.VERSION AndAlso aX.ST = aParentInstance.ST).ToList())

            ' With no rows in either source, numbering starts at 1.
            If Not lAttributes.Any() Then
                Return 1
            End If

            Return lAttributes.Select(Function(aX) aX.AUSEQ).Max() + 1
        End Function

        Private Function GetAuditDetails(ByVal aRndvRtStAu As RndvRtStAu) As Dictionary(Of String, Object)
            Dim result As Dictionary(Of String, Object) = New Dictionary(Of String, Object)()

            Dim lSampleTypeHeaderDTO As SampleTypeHeaderDTO
            ' An ST_VERSION of -1 selects whichever sample type version is marked active instead
            ' of a fixed version.
            If aRndvRtStAu.ST_VERSION = -1 Then
                lSampleTypeHeaderDTO = Me.[Session].Context.RndvSt.Where(Function(lUvSt) lUvSt.ST = aRndvRtStAu.ST AndAlso lUvSt.ACTIVE = NullableBool.True).Select(CustomMapper.RndvSt_Dto).FirstOrDefault()
            Else
                lSampleTypeHeaderDTO = Me.[Session].Context.RndvSt.Where(Function(lUvSt) lUvSt.ST = aRndvRtStAu.ST AndAlso lUvSt.VERSION = aRndvRtStAu.ST_VERSION).Select(CustomMapper.RndvSt_Dto).FirstOrDefault()
            End If

            ' If neither lookup matches, falls back to the sample type row with the highest
            ' ObjectVersion.
            If IsNothing(lSampleTypeHeaderDTO) Then
                Dim lSampleTypeFullDTOs = Me.Session.Context.RndvSt.Where(Function(lUvSt) lUvSt.ST = aRndvRtStAu.ST).Select(CustomMapper.RndvSt_Dto)
                lSampleTypeHeaderDTO = lSampleTypeFullDTOs.Where(Function(x) x.ObjectVersion.Value = lSampleTypeFullDTOs.Max(Function(y) y.ObjectVersion.Value)).FirstOrDefault()
            End If
            ' The audit values contain this single key.
            result.Add("ST_SHORT_DESC", lSampleTypeHeaderDTO.ShortDescription)

            Return result
        End Function
    End Class
End Namespace
