' Exposes the attributes linked to a parameter profile and supplies the audit labels and sequence
' numbering that the shared AttributeBase logic applies to those links. GetHeaders finds one
' profile by id, version, context and five keys, turns each linked attribute into a DTO stamped
' with the profile's identity, and returns them sorted by Sequence. The base class calls the three
' state overrides to label added, updated or deleted links, and GetSequenceNumber to pick the next
' AUSEQ for a new link under a profile.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model

Namespace ParameterProfile
Public Class ParameterProfileAttributes
    Inherits AttributeBase(Of RndvPpAu, RndvPp)
    Implements IParameterProfileAttributes

    Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.new(aSession)
    End Sub

    Friend Function GetHeaders(ByVal aParameterProfileId As Decimal?, ByVal aParameterProfileVersion As Decimal?, ByVal aPpContext As Decimal, ByVal aPpKey1 As String, ByVal aPpKey2 As String, ByVal aPpKey3 As String, ByVal aPpKey4 As String, ByVal aPpKey5 As String) As IEnumerable(Of AttributeDTO) Implements IParameterProfileAttributes.GetHeaders
        ' Null or empty key arguments are sent to FindFast as a single space rather than as given;
        ' if no profile matches, the list stays empty and an empty sequence is returned.
        Dim lParameterProfileEntity = Session.Context.RndvPp.FindFast(Session.Context, aParameterProfileId, aParameterProfileVersion, aPpContext, If(String.IsNullOrEmpty(aPpKey1), " ", aPpKey1), If(String.IsNullOrEmpty(aPpKey2), " ", aPpKey2), If(String.IsNullOrEmpty(aPpKey3), " ", aPpKey3), If(String.IsNullOrEmpty(aPpKey4), " ", aPpKey4), If(String.IsNullOrEmpty(aPpKey5), " ", aPpKey5))
        Dim lAttributes As New List(Of AttributeDTO)
        If lParameterProfileEntity IsNot Nothing Then
            For Each lRndvPpAuEntity In lParameterProfileEntity.RndvPpAu
                Dim lNavigableRndvPpAu = New NavigableRndvPpAu(Session, lRndvPpAuEntity, True)
                Dim lAttributeEntity As RndvAu = lNavigableRndvPpAu.RndvAu
                Dim lAttributeDTO = GetAssociatedAttributeEntity(lAttributeEntity, lRndvPpAuEntity)

                ' Parent id and version come from the arguments, while context and keys come from
                ' the link row, so a key passed as empty comes back with whatever value the row
                ' stores.
                lAttributeDTO.ParentId = aParameterProfileId
                lAttributeDTO.ParentVersion = aParameterProfileVersion
                lAttributeDTO.Context = lRndvPpAuEntity.CONTEXT
                lAttributeDTO.CONTEXT_KEY1 = lRndvPpAuEntity.CONTEXT_KEY1
                lAttributeDTO.CONTEXT_KEY2 = lRndvPpAuEntity.CONTEXT_KEY2
                lAttributeDTO.CONTEXT_KEY3 = lRndvPpAuEntity.CONTEXT_KEY3
                lAttributeDTO.CONTEXT_KEY4 = lRndvPpAuEntity.CONTEXT_KEY4
                lAttributeDTO.CONTEXT_KEY5 = lRndvPpAuEntity.CONTEXT_KEY5
                lAttributes.Add(lAttributeDTO)

            Next
        End If

        ' FillValueList runs once over the whole list, including when it is empty.
        FillValueList(lAttributes)
        ' OrderBy is deferred, so the sort happens when the caller enumerates the result.
        Return lAttributes.OrderBy(Function(x) x.Sequence)
    End Function

    ''' <summary>
    ''' The entity argument is not used; each state override returns only the description of its
    ''' matching PpAu audit action.
    ''' </summary>
    Protected Friend Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails
        Return New AttributeAuditDetails() With {.What = What.UpdatePpAu.GetDescription()}
    End Function

    Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails
        Return New AttributeAuditDetails() With {.What = What.AddPpAu.GetDescription()}
    End Function

    Protected Friend Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails
        Return New AttributeAuditDetails() With {.What = What.DeletePpAu.GetDescription()}
    End Function


    ''' <summary>
    ''' Indicates last sequence number used by a parent entity.
    ''' </summary>
    ''' <param name="aParentInstance"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function GetSequenceNumber(ByVal aParentInstance As RndvPp) As Decimal

        ' Tracked local rows are combined with rows queried from the database, so a new link that
        ' has not been saved yet still counts; a row present in both lists appears twice, which
        ' does not change the maximum.
        Dim lAttributes = Session.Context.RndvPpAu.Local.Where(Function(aX) aX.PP = aParentInstance.PP AndAlso aX.VERSION = aParentInstance.VERSION AndAlso aX.CONTEXT = aParentInstance.CONTEXT AndAlso aX.CONTEXT_KEY1 = aParentInstance.CONTEXT_KEY1 AndAlso aX.CONTEXT_KEY2 = aParentInstance.CONTEXT_KEY2 AndAlso aX.CONTEXT_KEY3 = aParentInstance.CONTEXT_KEY3 AndAlso aX.CONTEXT_KEY4 = aParentInstance.CONTEXT_KEY4 AndAlso aX.CONTEXT_KEY5 = aParentInstance.CONTEXT_KEY5).ToList()
        lAttributes.AddRange((From aX In Session.Context.RndvPpAu Where (aX.PP = aParentInstance.PP AndAlso aX.VERSION = aParentInstance.VERSION AndAlso aX.CONTEXT = aParentInstance.CONTEXT AndAlso aX.CONTEXT_KEY1 = aParentInstance.CONTEXT_KEY1 AndAlso aX.CONTEXT_KEY2 = aParentInstance.CONTEXT_KEY2 AndAlso aX.CONTEXT_KEY3 = aParentInstance.CONTEXT_KEY3 AndAlso aX.CONTEXT_KEY4 = aParentInstance.CONTEXT_KEY4 AndAlso aX.CONTEXT_KEY5 = aParentInstance.CONTEXT_KEY5)).ToList())

        ' A profile with no linked attributes starts numbering at 1.
        If Not lAttributes.Any Then
            Return 1
        End If

        ' For example, saved AUSEQ values 1, 2 and 3 plus an unsaved local 4 give a maximum of 4,
        ' so the method returns 5.
        Return lAttributes.Select(Function(aX) aX.AUSEQ).Max() + 1
    End Function

End Class
End Namespace
