Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model

Namespace ParameterProfile
''' <summary>
''' Attributes attached to a parameter definition of a parameter profile [RndvPpPrAu], matched on
''' the profile's id, version, context and five context keys, the parameter definition and its
''' sequence.
''' </summary>
Public Class ParameterProfileParameterDefinitionAttributes
    Inherits AttributeBase(Of RndvPpPrAu, RndvPpPr)
    Implements IParameterProfileParameterDefinitionAttributes

    ''' <summary>
    ''' Only passes the session to the attribute base class.
    ''' </summary>
    Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' Returns an empty sequence when the profile id, profile version, parameter definition id or
    ''' sequence is Nothing. Otherwise it loads the matching RndvPpPrAu rows, turns each into a DTO,
    ''' fills the value lists and sorts by Sequence. The context is not nullable, so it is always
    ''' part of the match.
    ''' </summary>
    Friend Function GetHeaders(aParamProfileId As Decimal?, aParamProfileVersion As Decimal?, aContext As Decimal, aKey1 As String, aKey2 As String, aKey3 As String, aKey4 As String, aKey5 As String,
                               aParamDefId As Decimal?, aParamVersion As Decimal?, aParamDefSequence As Decimal?) As IEnumerable(Of AttributeDTO) Implements IParameterProfileParameterDefinitionAttributes.GetHeaders
        ' Unused context keys are stored as a single space, as for the profile's own attributes.
        Dim lKey1 = If(String.IsNullOrEmpty(aKey1), " ", aKey1)
        Dim lKey2 = If(String.IsNullOrEmpty(aKey2), " ", aKey2)
        Dim lKey3 = If(String.IsNullOrEmpty(aKey3), " ", aKey3)
        Dim lKey4 = If(String.IsNullOrEmpty(aKey4), " ", aKey4)
        Dim lKey5 = If(String.IsNullOrEmpty(aKey5), " ", aKey5)
        ' The list is created before the check so that the no-keys case still goes through
        ' FillValueList and the sort.
        Dim lAttributes As New List(Of AttributeDTO)
        If aParamProfileId.HasValue AndAlso aParamProfileVersion.HasValue AndAlso aParamDefId.HasValue AndAlso aParamDefSequence.HasValue Then
            ' ROOT_PARENT_ID holds the profile id on these rows. ToList runs the query once,
            ' before the loop reads RndvAu on each row.
            Dim lEntities = Session.Context.RndvPpPrAu.Where(Function(x) x.ROOT_PARENT_ID = aParamProfileId.Value AndAlso x.VERSION = aParamProfileVersion.Value AndAlso x.CONTEXT = aContext AndAlso
                                                                 x.CONTEXT_KEY1 = lKey1 AndAlso x.CONTEXT_KEY2 = lKey2 AndAlso x.CONTEXT_KEY3 = lKey3 AndAlso x.CONTEXT_KEY4 = lKey4 AndAlso x.CONTEXT_KEY5 = lKey5 AndAlso
                                                                 x.PR = aParamDefId.Value AndAlso x.SEQ = aParamDefSequence.Value).ToList()
            For Each lRndvPpPrAu In lEntities
                ' The DTO is built from the row's attribute record (RndvAu) together with the link
                ' row itself.
                Dim lAttributeDTO = GetAssociatedAttributeEntity(lRndvPpPrAu.RndvAu, lRndvPpPrAu)
                ' The parent fields point at the profile, not at the parameter definition.
                lAttributeDTO.ParentId = aParamProfileId
                lAttributeDTO.ParentVersion = aParamProfileVersion
                ' The context and keys are copied from the stored row, not from the arguments. A
                ' caller who passed "" for a key gets " " back in the DTO.
                lAttributeDTO.Context = lRndvPpPrAu.CONTEXT
                lAttributeDTO.CONTEXT_KEY1 = lRndvPpPrAu.CONTEXT_KEY1
                lAttributeDTO.CONTEXT_KEY2 = lRndvPpPrAu.CONTEXT_KEY2
                lAttributeDTO.CONTEXT_KEY3 = lRndvPpPrAu.CONTEXT_KEY3
                lAttributeDTO.CONTEXT_KEY4 = lRndvPpPrAu.CONTEXT_KEY4
                lAttributeDTO.CONTEXT_KEY5 = lRndvPpPrAu.CONTEXT_KEY5
                lAttributes.Add(lAttributeDTO)
            Next
        End If

        ' Runs on the full list, so an empty list is passed through as well.
        FillValueList(lAttributes)
        ' The sort is deferred and happens when the caller enumerates the result. Sequences 3, 1,
        ' 2 come back as 1, 2, 3.
        Return lAttributes.OrderBy(Function(x) x.Sequence)
    End Function

    ''' <summary>
    ''' Each audit state carries only its What description; the entity argument is not read. The
    ''' same holds for the added and deleted states below.
    ''' </summary>
    Protected Friend Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails
        Return New AttributeAuditDetails() With {.What = What.UpdatePpPrAu.GetDescription()}
    End Function

    Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails
        Return New AttributeAuditDetails() With {.What = What.AddPpPrAu.GetDescription()}
    End Function

    Protected Friend Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails
        Return New AttributeAuditDetails() With {.What = What.DeletePpPrAu.GetDescription()}
    End Function

    ''' <summary>
    ''' Indicates last sequence number used by a parameter definition of a profile; attributes
    ''' added in this session and not yet saved count as well.
    ''' </summary>
    Protected Overrides Function GetSequenceNumber(ByVal aParentInstance As RndvPpPr) As Decimal
        ' Starts with the entities the context already tracks, including ones added but not yet
        ' saved. The parent's keys are compared exactly as stored.
        Dim lAttributes = Session.Context.RndvPpPrAu.Local.Where(Function(aX) aX.ROOT_PARENT_ID = aParentInstance.PP AndAlso aX.VERSION = aParentInstance.VERSION AndAlso aX.CONTEXT = aParentInstance.CONTEXT AndAlso aX.CONTEXT_KEY1 = aParentInstance.CONTEXT_KEY1 AndAlso aX.CONTEXT_KEY2 = aParentInstance.CONTEXT_KEY2 AndAlso aX.CONTEXT_KEY3 = aParentInstance.CONTEXT_KEY3 AndAlso aX.CONTEXT_KEY4 = aParentInstance.CONTEXT_KEY4 AndAlso aX.CONTEXT_KEY5 = aParentInstance.CONTEXT_KEY5 AndAlso aX.PR = aParentInstance.PR AndAlso aX.SEQ = aParentInstance.SEQ).ToList()
        ' Then adds the database rows. A saved row that is also tracked appears twice, which does
        ' not change the maximum.
        lAttributes.AddRange((From aX In Session.Context.RndvPpPrAu Where (aX.ROOT_PARENT_ID = aParentInstance.PP AndAlso aX.VERSION = aParentInstance.VERSION AndAlso aX.CONTEXT = aParentInstance.CONTEXT AndAlso aX.CONTEXT_KEY1 = aParentInstance.CONTEXT_KEY1 AndAlso aX.CONTEXT_KEY2 = aParentInstance.CONTEXT_KEY2 AndAlso aX.CONTEXT_KEY3 = aParentInstance.CONTEXT_KEY3 AndAlso aX.CONTEXT_KEY4 = aParentInstance.CONTEXT_KEY4 AndAlso aX.CONTEXT_KEY5 = aParentInstance.CONTEXT_KEY5 AndAlso aX.PR = aParentInstance.PR AndAlso aX.SEQ = aParentInstance.SEQ)).ToList())

        ' The first attribute of a parameter definition gets sequence 1.
        If Not lAttributes.Any Then
            Return 1
        End If

        ' Stored and pending AUSEQ values 1, 2 and 5 give 6. Gaps are never reused.
        Return lAttributes.Select(Function(aX) aX.AUSEQ).Max() + 1
    End Function

End Class
End Namespace
