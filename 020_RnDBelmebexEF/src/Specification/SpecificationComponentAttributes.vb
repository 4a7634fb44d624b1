' Builds attribute rows for a specification component and supplies the component-specific hooks
' its attribute base class uses for auditing and sequencing. GetHeaders loads the component by id
' and resolves each attribute link to its attribute definition. It maps each definition into a
' DTO, overlays the link's own sequence and value, fills value lists and returns the rows sorted
' by sequence. The three audit hooks share GetAuditParameters to describe the affected component.
' GetSequenceNumber picks the next free sequence for a new link.
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF.ExtensionMethods
Imports System.Data.Entity

Namespace Specification
Public Class SpecificationComponentAttributes
    Inherits BusinessLayer.EF.Attribute.AttributeBase(Of Model.EF.RndvSpIiCompAu, Model.EF.RndvSpIiComp)

    Public Sub New(aSession As ISession(Of Model.EF.RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' An id that matches no component gives an empty result instead of an error. A link whose
    ''' attribute definition cannot be resolved throws InconsistencyException.
    ''' </summary>
    Friend Function GetHeaders(aUniqueId As Decimal?) As IQueryable(Of AttributeDTO)

        Dim lComponent As Model.EF.RndvSpIiComp = Session.Context.RndvSpIiComp.FindFast(Session.Context, aUniqueId)

        Dim lList As New List(Of AttributeDTO)

        If lComponent Is Nothing Then Return lList.AsQueryable

        ' Get all component Attributes 
        For Each lCompAU As Model.EF.RndvSpIiCompAu In lComponent.RndvSpIiCompAu

            Dim lAU As Model.EF.RndvAu = New NavigableRndvSpIiCompAu(Session, lCompAU, True).RndvAu

            If lAU Is Nothing Then Throw New InconsistencyException(Me.GetTranslatedException("AttributeNotFound"))

            ' Map to DTO
            Dim lAttributeDto As New AttributeDTO
            ' The mapper fills the shared attribute fields first, so the link-specific assignments
            ' below overwrite anything it set for ParentId, Sequence or Value.
            CustomMapper.Map(lAU, lAttributeDto)

            lAttributeDto.ParentId = aUniqueId
            lAttributeDto.Sequence = lCompAU.AUSEQ
            lAttributeDto.Value = lCompAU.VALUE
            lList.Add(lAttributeDto)
        Next

        ' FillValueList runs over the same DTO instances that are sorted on the next line.
        Me.FillValueList(lList.AsQueryable)

        Return lList.OrderBy(Function(x) x.Sequence).AsQueryable

    End Function

    Protected Overrides Function GetUpdatedState(aEntityObject As Object) As BusinessLayer.EF.Attribute.AttributeAuditDetails

        Dim lReturn As New BusinessLayer.EF.Attribute.AttributeAuditDetails

        ' TryCast gives Nothing for any other entity type. Values is then left unset, while What
        ' is still filled.
        Dim lCompSU = TryCast(aEntityObject, Model.EF.RndvSpIiCompAu)

        If Not IsNothing(lCompSU) Then lReturn.Values = GetAuditParameters(lCompSU.UNIQUE_ID)
        lReturn.What = Common.Enums.What.CompUpdated.GetDescription

        Return lReturn

    End Function

    Protected Overrides Function GetAddedState(aEntityObject As Object) As BusinessLayer.EF.Attribute.AttributeAuditDetails

        Dim lReturn As New BusinessLayer.EF.Attribute.AttributeAuditDetails

        Dim lCompSU = TryCast(aEntityObject, Model.EF.RndvSpIiCompAu)

        If Not IsNothing(lCompSU) Then lReturn.Values = GetAuditParameters(lCompSU.UNIQUE_ID)
        lReturn.What = Common.Enums.What.CompAdded.GetDescription

        Return lReturn

    End Function

    Protected Overrides Function GetDeletedState(aEntityObject As Object) As BusinessLayer.EF.Attribute.AttributeAuditDetails

        Dim lReturn As New BusinessLayer.EF.Attribute.AttributeAuditDetails

        Dim lCompSU = TryCast(aEntityObject, Model.EF.RndvSpIiCompAu)

        If Not IsNothing(lCompSU) Then lReturn.Values = GetAuditParameters(lCompSU.UNIQUE_ID)
        lReturn.What = Common.Enums.What.CompDeleted.GetDescription

        Return lReturn
    End Function

    Protected Overrides Function GetSequenceNumber(aParentInstance As Model.EF.RndvSpIiComp) As Decimal

        ' Local holds entities the context tracks, including added rows not yet saved. The
        ' database query adds stored rows, so a loaded row can appear twice, which does not change
        ' the maximum.
        Dim lList = Session.Context.RndvSpIiCompAu.Local.Where(Function(compAU) compAU.UNIQUE_ID = aParentInstance.UNIQUE_ID).ToList

        lList.AddRange(Session.Context.RndvSpIiCompAu.Where(Function(compAU) compAU.UNIQUE_ID = aParentInstance.UNIQUE_ID).ToList)

        ' With no rows the first sequence is 1. Stored sequences 1 and 3 plus a pending 4 give 5.
        If Not lList.Any() Then
            Return 1
        Else
            Return lList.Select(Function(aX) aX.AUSEQ).Max + 1
        End If
    End Function

    ''' <summary>
    ''' Returns an empty dictionary when the component is not found.
    ''' </summary>
    Private Function GetAuditParameters(aUniqueId As Decimal) As Dictionary(Of String, Object)

        Dim lReturn As New Dictionary(Of String, Object)

        Dim lComponent As Model.EF.RndvSpIiComp =
                Session.Context.RndvSpIiComp.FindFast(Session.Context, aUniqueId)

        If lComponent IsNot Nothing Then

            ' The parent item is found through the component's five-part key. When it is absent,
            ' DISPL_TITLE falls back to an empty string.
            Dim compSub As Model.EF.RndvSpIi =
                Session.Context.RndvSpIi.FindFast(Session.Context, lComponent.SP, lComponent.SP_VERSION, lComponent.IC, lComponent.ICNODE, lComponent.IINODE)

            lReturn.Add("COMP_SHORT_DESC", lComponent.SHORT_DESC)
            lReturn.Add("ORDER_NUMBER", lComponent.ORDER_NUMBER)
            lReturn.Add("DISPL_TITLE", If(compSub IsNot Nothing, compSub.DSP_TITLE, String.Empty))
        End If

        Return lReturn

    End Function

End Class
End Namespace
